' ReSharper disable InconsistentNaming
#Region " Imports "

Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security
Imports System.Security.Permissions
Imports System.Text
Imports System.Threading
Imports System.Timers
Imports System.Windows.Forms
Imports RenraRia.Localization

#End Region

Namespace INI

    ''' <summary>
    ''' Allgemeine Basisklasse für INI-Dateien
    ''' </summary>
    ''' <remarks></remarks>
    <DebuggerDisplay("INI.File({mv_sFile}): Count = {Count}")> Partial Public Class FileBase
        Implements ILocalizationResource
#Region " Properties "

        ''' <summary>
        ''' Each field's value equals its own name, and GetSpecialFolderPath lowercases its argument
        ''' before matching. These constants can therefore be passed straight to it, or written
        ''' between placeholder delimiters for Normalize. Paired names such as AllUsersDesktop and
        ''' CommonDesktop, or Desktop and DesktopDirectory, reach the same branch and return the
        ''' same folder.
        ''' </summary>
        Public Class SpecialFolderNames
            Public Shared ReadOnly MyDocuments As String = "MyDocuments"
            Public Shared ReadOnly Desktop As String = "Desktop"
            Public Shared ReadOnly DesktopDirectory As String = "DesktopDirectory"
            Public Shared ReadOnly MyPictures As String = "MyPictures"
            Public Shared ReadOnly Personal As String = "Personal"
            Public Shared ReadOnly MyMusic As String = "MyMusic"
            Public Shared ReadOnly System As String = "System"
            Public Shared ReadOnly ProgramFiles As String = "ProgramFiles"
            Public Shared ReadOnly Temp As String = "Temp"
            Public Shared ReadOnly Favorites As String = "Favorites"
            Public Shared ReadOnly NetHood As String = "NetHood"
            Public Shared ReadOnly PrintHood As String = "PrintHood"
            Public Shared ReadOnly ApplicationData As String = "ApplicationData"
            Public Shared ReadOnly Cookies As String = "Cookies"
            Public Shared ReadOnly History As String = "History"
            Public Shared ReadOnly InternetCache As String = "InternetCache"
            Public Shared ReadOnly LocalApplicationData As String = "LocalApplicationData"
            Public Shared ReadOnly Programs As String = "Programs"
            Public Shared ReadOnly Recent As String = "Recent"
            Public Shared ReadOnly SendTo As String = "SendTo"
            Public Shared ReadOnly StartMenu As String = "StartMenu"
            Public Shared ReadOnly StartUp As String = "StartUp"
            Public Shared ReadOnly Templates As String = "Templates"
            Public Shared ReadOnly MyVideo As String = "MyVideo"
            Public Shared ReadOnly MyContacts As String = "MyContacts"
            Public Shared ReadOnly MyDownloads As String = "MyDownloads"
            Public Shared ReadOnly AllUsersDesktop As String = "AllUsersDesktop"
            Public Shared ReadOnly CommonDesktop As String = "CommonDesktop"
            Public Shared ReadOnly AllUsersStartMenu As String = "AllUsersStartMenu"
            Public Shared ReadOnly CommonStartMenu As String = "CommonStartMenu"
            Public Shared ReadOnly AllUsersPrograms As String = "AllUsersPrograms"
            Public Shared ReadOnly CommonPrograms As String = "CommonPrograms"
            Public Shared ReadOnly AllUsersStartUp As String = "AllUsersStartUp"
            Public Shared ReadOnly CommonStartUp As String = "CommonStartUp"
            Public Shared ReadOnly CommonDocuments As String = "CommonDocuments"
            Public Shared ReadOnly CommonTemplates As String = "CommonTemplates"
            Public Shared ReadOnly CommonMusic As String = "CommonMusic"
            Public Shared ReadOnly CommonPictures As String = "CommonPictures"
            Public Shared ReadOnly CommonVideo As String = "CommonVideo"
            Public Shared ReadOnly CommonDownloads As String = "CommonDownloads"
            Public Shared ReadOnly CommonApplicationData As String = "CommonApplicationData"
            Public Shared ReadOnly CommonProgramFiles As String = "CommonProgramFiles"
        End Class

        ''' <summary>
        ''' Name der Datei
        ''' </summary>
        ''' <remarks></remarks>
        Protected mv_sFile As String = ""
        ''' <summary>
        ''' Sektionen
        ''' </summary>
        Protected _aSections As List(Of Section) = New List(Of Section)()
        ''' <summary>
        ''' Aktuelle Sektion
        ''' </summary>
        Protected _ActiveSection As Section = Nothing
        ''' <summary>
        ''' Typ der Datei
        ''' </summary>
        Protected mv_lType As Typ = Typ.Standard
        ''' <summary>
        ''' Tabulator für automatische Ausrichtung der Kommentare
        ''' </summary>
        ''' <remarks></remarks>
        Protected mv_lCommentTabulator As Integer = 60
        ''' <summary>
        ''' Fehlercontainer für Fehlerauswertung
        ''' </summary>
        Public [Error] As ErrorContainer
        ''' <summary>
        ''' Flag zur Feststellung, ob INI erfolgreich geladen wurde
        ''' </summary>
        Protected _LoadSuccess As Boolean = False

        'Allgemeine Eigenschaften
        ''' <summary>
        ''' Read only
        ''' </summary>
        Protected mv_bReadOnly As Boolean = False
        ''' <summary>
        ''' Backup nach Laden erstellen
        ''' </summary>
        Protected mv_bBackup As Boolean = False
        ''' <summary>
        ''' Flag zur Feststellung von Änderungen
        ''' </summary>
        Protected mv_bDirty As Boolean = False
        ''' <summary>
        ''' Copyright anzeigen
        ''' </summary>
        Protected mv_Copyright As String = "©2003-" & Year(DateAndTime.Now) & " Example Author"
        ''' <summary>
        ''' Array mit den Platzhalter-Zeichen
        ''' </summary>
        Protected mv_aPlaceHolder As String() = {"{", "}", "%", "%"}
        ''' <summary>
        ''' Datei ist codiert
        ''' </summary>
        Protected mv_bCoded As Boolean = False
        ''' <summary>
        ''' Starts as Code1, but the base Decode sets it to UnCoded on every load, so a freshly
        ''' loaded base instance reports UnCoded. SaveToStream passes this value to Encode. The
        ''' CodeType property accepts only the three known values.
        ''' </summary>
        Protected mv_CodeType As CodeType = CodeType.Code1

        'File Sharing
        ''' <summary>
        ''' Konstante für Datei: Zugriffsart: Lesen
        ''' </summary>
        Protected Const mv_ForReading As Integer = 1
        ''' <summary>
        ''' Konstante für Datei: Zugriffsart: Schreiben
        ''' </summary>
        Protected Const mv_ForWriting As Integer = 2
        ''' <summary>
        ''' Konstante für Datei: Zugriffsart: Anhängen
        ''' </summary>
        Protected Const mv_ForAppending As Integer = 8
        ''' <summary>
        ''' Erstellungsdatum
        ''' </summary>
        Protected mv_CreationDate As DateTime
        ''' <summary>
        ''' Flag zum Verwenden des Erstellungsdatums
        ''' </summary>
        Protected mv_bCreationDateUse As Boolean = False

        ''' <summary>
        ''' Datei-Zeit
        ''' </summary>
        Protected _FileTime As DateTime = Now

        'Autosave
        ''' <summary>
        ''' Automatischer Speicherintervall
        ''' </summary>
        Protected _SaveInterval As Double = 30000
        ''' <summary>
        ''' Autospeichern der Datei
        ''' </summary>
        Protected _AutoSave As Boolean = False
        ''' <summary>
        ''' Interner Timer, der zum automatischen Speichern verwendet wird
        ''' </summary>
        Protected _Timer As Timers.Timer
        ''' <summary>
        ''' Timer-Sperrobjekt
        ''' </summary>
        Private _TimerDeInstall As New Object()

        'Autoload
        ''' <summary>
        ''' Automatisches Laden der Datei
        ''' </summary>
        Protected _AutoLoad As Boolean = False
        ''' <summary>
        ''' IO-Objekt mit Beobachtungsauftrag
        ''' </summary>
        Protected _IOWatcher As IO.FileSystemWatcher
        ''' <summary>
        ''' Sperrobjekt für _IOWatcher
        ''' </summary>
        Protected _SyncIOWatcher As New Object()
        ''' <summary>
        ''' Remembers the state last requested through WatcherSuspend. The setter compares against
        ''' it and only touches the watcher when the requested state differs.
        ''' </summary>
        Private _WatcherSuspend As Boolean = False
        ''' <summary>
        ''' Serializes LoadByEvent. FileSystemWatcher raises Changed on worker threads and can raise
        ''' it several times for one write, so two reloads could otherwise swap _aSections at the
        ''' same time.
        ''' </summary>
        Private _LoadByEventSync As New Object()

        Private _ThreadSaveSave As New Object()

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Standard Konstruktor
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            ' The parameterless constructor creates one unnamed, active section before any file
            ' exists. Key, KeyExt and the other members that work on the active section therefore
            ' succeed instead of raising "no section selected". SaveToMemory writes no header for
            ' an unnamed section, so its keys come out at the top of the text.
            [Error] = New ErrorContainer()

            ' The section receives the same error container and this instance as parent, so its
            ' errors land in [Error] and its changes are reported to this file.
            Dim oSekt As New Section([Error], Me)
            oSekt.INIType = mv_lType
            _ActiveSection = oSekt
            _aSections.Add(_ActiveSection)
        End Sub

        ''' <summary>
        ''' Konstruktor
        ''' </summary>
        ''' <param name="oErrContainer">Einsprungfehlerbehandlungsklasse</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal oErrContainer As ErrorContainer)
            ' A Nothing container is replaced by a new one, so every later [Error].Raise has a
            ' target.
            If oErrContainer Is Nothing Then
                [Error] = New ErrorContainer()
            Else
                [Error] = oErrContainer
            End If

            Dim oSekt As New Section([Error], Me)
            oSekt.INIType = mv_lType
            _ActiveSection = oSekt
            _aSections.Add(_ActiveSection)
        End Sub

        ''' <summary>
        ''' Konstruktor
        ''' </summary>
        ''' <param name="sFile">Einzulesende Datei</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal sFile As String)
            'Error-Objekt erzeugen
            [Error] = New ErrorContainer()
            ' The FileName setter does the whole load. No default section is added on this path,
            ' so if the file is missing _aSections stays empty and _ActiveSection stays Nothing.
            ' Key access then raises the "no section selected" error.
            FileName = sFile
        End Sub

        ''' <summary>
        ''' Konstruktor
        ''' </summary>
        ''' <param name="sFile">Einzulesende Datei</param>
        ''' <param name="oErrContainer">Einsprungfehlerbehandlungsklasse</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal sFile As String, ByVal oErrContainer As ErrorContainer)
            If oErrContainer Is Nothing Then
                [Error] = New ErrorContainer()
            Else
                [Error] = oErrContainer
            End If
            ' Same as the single-argument file constructor: loading happens in the FileName
            ' setter, and a missing file leaves the instance without sections.
            FileName = sFile
        End Sub

        ''' <summary>
        ''' Konstruktor
        ''' </summary>
        ''' <param name="oStream"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal oStream As Stream, ByVal Key As Key)
            ' Reads the whole stream into memory and parses it like file text. The buffer is sized
            ' from oStream.Length while Read starts at the current position, so the stream must be
            ' positioned at its start. The Key argument is not read here.
            [Error] = New ErrorContainer()
            Dim oRawData() As Byte
            Dim lDataLen, lAnzahl, lPosition As Integer

            ReDim oRawData(CInt(oStream.Length - 1))
            ' The chunk size is at most 4096 bytes (&H1000). For a 10000-byte stream the reads are
            ' 4096 and 4096. At position 8192, 8192+4096 passes the end, so the last chunk is
            ' shrunk to 1808 and the loop stops at exactly 10000.
            lAnzahl = Math.Min(CInt(oStream.Length), &H1000)
            lPosition = 0
            Do
                lDataLen = oStream.Read(oRawData, lPosition, lAnzahl)
                ' Read may return fewer bytes than requested, so the position advances by the
                ' actual count. A return of 0 means end of stream; any bytes not yet filled stay
                ' zero.
                If lDataLen = 0 Then Exit Do
                lPosition += lDataLen
                If lPosition >= oRawData.Length Then Exit Do
                If lPosition + lAnzahl >= oRawData.Length Then lAnzahl = oRawData.Length - lPosition
            Loop
            ' Decode turns the bytes into text (code page 1252 in the base class, and it sets
            ' mv_CodeType to UnCoded), and LoadFromMemory splits that text into sections.
            ' _LoadSuccess is set to True without a further check.
            LoadFromMemory(Decode(oRawData))
            _LoadSuccess = True
        End Sub

        ''' <summary>
        ''' The byte count comes from the caller instead of oStream.Length, for streams that cannot
        ''' report a length. Exactly StreamLength bytes are buffered. If the stream ends early, the
        ''' remaining zero bytes decode to NUL characters in the parsed text.
        ''' </summary>
        Public Sub New(ByVal oStream As Stream, ByVal StreamLength As Integer, ByVal Key As Key)
            [Error] = New ErrorContainer()
            Dim oRawData() As Byte
            Dim lDataLen, lAnzahl, lPosition As Integer

            ReDim oRawData(StreamLength - 1)
            lAnzahl = Math.Min(StreamLength, &H1000)
            lPosition = 0
            Do
                lDataLen = oStream.Read(oRawData, lPosition, lAnzahl)
                If lDataLen = 0 Then Exit Do
                lPosition += lDataLen
                If lPosition >= oRawData.Length Then Exit Do
                If lPosition + lAnzahl >= oRawData.Length Then lAnzahl = oRawData.Length - lPosition
            Loop
            LoadFromMemory(Decode(oRawData))
            _LoadSuccess = True
        End Sub

#End Region

#Region " Ressourcen-System "

        ''' <summary>
        ''' Shared localization source taken from LocalizationBase.LanguageResource. When it is
        ''' Nothing, every resource lookup in this class falls back to the built-in tables of
        ''' GetLocalResources.
        ''' </summary>
        Private Shared WithEvents _LocalizationBase As LanguageResourceBase

        ''' <summary>
        ''' Each member's value is the position of its text in _Resources and in both
        ''' GetLocalResources tables, which hold 27 entries each for 0..26. The class also indexes
        ''' _Resources with bare numbers, such as _Resources(2) for ErrorSectionNotSelected and
        ''' _Resources(10) for ErrorSectionNotFound, so members must not be reordered.
        ''' </summary>
        Public Enum ResourceIndex As Integer
            Copyright = 0
            Version = 1
            ErrorSectionNotSelected = 2
            ErrorNoWriteMode = 3
            ErrorFileWriting = 4
            ErrorFileCantOpen = 5
            ErrorBackupNotCreated = 6
            ErrorFileNotExist = 7
            ErrorOneInstance = 8
            ErrorUnknownFileType = 9
            ErrorSectionNotFound = 10
            ErrorSpecialShellFolder = 11
            ErrorPathCantResolved = 12
            ErrorPlaceholderCantDetermined = 13
            ErrorRegistryKeyNotExists = 14
            ErrorPlaceholderUnknown = 15
            ErrorWhileCoding = 16
            MessageErrorFileWriting = 17
            MessageTryAgain = 18
            ErrorSectionIndexLower0 = 19
            ErrorSectionIndexGreaterCount = 20
            ErrorSectionNameEmpty = 21
            ErrorSectionIndexOutOfRange = 22
            ErrorCodeLength = 23
            ErrorSecurityBreakAccess = 24
            ErrorMessageInvalidLiterals = 25
            AskRetry = 26
        End Enum

        ''' <summary>
        ''' Returns an error message that is stored in the Resources
        ''' </summary>
        ''' <param name="eIndex">Index to the message required from the resources
        ''' Zugriff über <see cref="FileBase.ResourceIndex">INI.FileBase.ResourceIndex.[Element]</see>
        ''' </param>
        ''' <returns>Resource text</returns>
        ''' <remarks></remarks>
        Public Shared Function ResourceString(ByVal eIndex As ResourceIndex) As String
            ' Reads from the shared _Resources table. It is filled once at type initialization by
            ' InitResources and replaced later by SetCultureData or SetCurrentCultureName.
            Return _Resources(eIndex)
        End Function

        ''' <summary>
        ''' Uses the application culture. Without a localization source, or without a stored section
        ''' for that culture, it returns a built-in table; the ByRef argument then records "de" or
        ''' "" in _CurrentCultureName. When a section exists, the built-in table for the same
        ''' culture supplies the text for any entries the section lacks.
        ''' </summary>
        Private Shared Function InitResources() As String()
            _LocalizationBase = LocalizationBase.LanguageResource
            Dim Section As Section
            Dim sCultureName As String = My.Application.Culture.Name
            If _LocalizationBase Is Nothing Then Return GetLocalResources(sCultureName, _CurrentCultureName)

            Section = _LocalizationBase.LoadResourceDataSection(sCultureName, _ResourceClassName)
            If Section Is Nothing Then Return GetLocalResources(sCultureName, _CurrentCultureName)

            ' Here the full culture name is stored (for example "de-DE"), whereas the fallback
            ' paths store only the two-letter "de" or an empty string.
            _CurrentCultureName = sCultureName
            Return LanguageResourceBase.LoadLocalizationFromSection(Section, System.Enum.GetNames(GetType(ResourceIndex)), GetLocalResources(sCultureName, Nothing))
        End Function

        ''' <summary>
        ''' The names come in declaration order, which is also their position in _Resources, so a
        ''' name array and a value array line up index by index.
        ''' </summary>
        Public Shared Function ResourceNames() As String()
            Return [Enum].GetNames(GetType(ResourceIndex))
        End Function

        ''' <summary>
        ''' Shared fields initialize in declaration order. This field must stay above _Resources,
        ''' because InitResources reads it while _Resources is being initialized.
        ''' </summary>
        Private Shared ReadOnly _ResourceClassName As String = "INI.FileBase"

        ''' <summary>
        ''' Built when the class is first used, by calling InitResources. Every error message and
        ''' the About text read from this array.
        ''' </summary>
        Protected Shared _Resources As String() = InitResources()

        ''' <summary>
        ''' The class name under which localization data for this class is stored and looked up in
        ''' LoadResourceDataSection.
        ''' </summary>
        Private Function _ILocalizationResource_GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
            Return _ResourceClassName
        End Function

        ''' <summary>
        ''' The cultures with built-in text: "de" for the German table and "" for the English table,
        ''' which GetLocalResources returns for every other culture name.
        ''' </summary>
        Private Function _ILocalizationResource_GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
            Return New String() {"de", ""}
        End Function

        ''' <summary>
        ''' Current culture
        ''' </summary>
        Private Shared _CurrentCultureName As String

        ''' <summary>
        ''' Prefers the name stored by the last successful culture switch. Otherwise it maps the
        ''' current thread culture the same way GetLocalResources does: any name starting with "de"
        ''' gives "de", and everything else gives "".
        ''' </summary>
        Private Function _ILocalizationResource_GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
            If _CurrentCultureName IsNot Nothing Then Return _CurrentCultureName

            If Globalization.CultureInfo.CurrentCulture.Name.StartsWith("de") Then Return "de"
            Return ""
        End Function

        ''' <summary>
        ''' Returns the enum names and the active text table in matching order. The table is cloned
        ''' so a caller editing Values cannot change _Resources. If no table exists yet, the
        ''' built-in table for the current culture is returned. The result is always True.
        ''' </summary>
        Private Function _ILocalizationResource_GetCultureData(ByVal CultureName As String, ByRef Enums() As String, ByRef Values() As String) As Boolean Implements ILocalizationResource.GetCultureData
            Enums = [Enum].GetNames(GetType(ResourceIndex))
            If _Resources Is Nothing Then
                Values = GetLocalResources(GetCurrentCultureName(), Nothing)
            Else
                Values = CType(_Resources.Clone(), String())
            End If
            Return True
        End Function

        ''' <summary>
        ''' Starts from the built-in table for CultureName and overlays the supplied values, matched
        ''' by enum name. A name that does not parse as a ResourceIndex is skipped, so that entry
        ''' keeps its built-in text. Example: Enums {"Version","Foo"} and Values {"v","x"} set index
        ''' 1 to "v" and ignore "Foo". Values needs at least as many entries as Enums.
        ''' </summary>
        Private Function _ILocalizationResource_SetCultureData(ByVal CultureName As String, ByVal Enums() As String, ByVal Values() As String) As Boolean Implements ILocalizationResource.SetCultureData
            Dim aEnums As String() = [Enum].GetNames(GetType(ResourceIndex))
            Dim aValues As String() = GetLocalResources(CultureName, Nothing)    'Copy local resources
            Dim eResIndex As ResourceIndex
            Dim lIndex As Integer

            For lIndex = 0 To Enums.GetUpperBound(0)
                If [Enum].TryParse(Enums(lIndex), eResIndex) Then aValues(eResIndex) = Values(lIndex)
            Next

            _CurrentCultureName = CultureName
            _Resources = aValues

            Return True
        End Function

        ''' <summary>
        ''' Without a localization source it uses the built-in table, and the ByRef argument records
        ''' "de" or "". With a source, entries missing from the loaded section default to the
        ''' English table. Only when a section loaded and produced a table is the full CultureName
        ''' stored.
        ''' </summary>
        Private Sub _ILocalizationResource_SetCurrentCultureName(ByVal CultureName As String) Implements ILocalizationResource.SetCurrentCultureName
            If _LocalizationBase Is Nothing Then
                _Resources = GetLocalResources(CultureName, _CurrentCultureName)
                Return
            End If
            Dim Section As Section = _LocalizationBase.LoadResourceDataSection(CultureName, GetResourceClassName())
            If Section IsNot Nothing Then
                _Resources = LanguageResourceBase.LoadLocalizationFromSection(Section, System.Enum.GetNames(GetType(ResourceIndex)), GetLocalResources("", Nothing))
            Else
                _Resources = GetLocalResources(CultureName, _CurrentCultureName)
                Return
            End If
            If _Resources Is Nothing Then
                _Resources = GetLocalResources(CultureName, _CurrentCultureName)
                Return
            End If
            _CurrentCultureName = CultureName
        End Sub

        ''' <summary>
        ''' Only the first two characters matter: "de", "de-AT" and "de-CH" give the German table,
        ''' and any other name, including "" and "en-US", gives the English one. A new array is
        ''' built on every call, so callers may change the result freely. ResultCultureName receives
        ''' "de" or "" to match.
        ''' </summary>
        Public Shared Function GetLocalResources(ByVal CultureName As String, ByRef ResultCultureName As String) As String()
            Dim asValues As String()

            Select Case Left(CultureName, 2)
                Case "de"
                    asValues = {"Copyright", "Version", "Kein Bereich ausgewählt!", "Datei kann nicht im Schreibmodus geöffnet werden!", "Fehler beim Schreiben der Datei", "Datei kann nicht geöffnet werden", "Backupdatei konnte nicht erzeugt werden!", "Datei nicht vorhanden!", "Instanz darf nicht mehrmals verwendet werden!", "Datei-Typ unbekannt!", "Bereich nicht gefunden!", "Spezieller Shell-Ordner.", "Pfad kann nicht aufgelöst werden!", "Platzhalter kann nicht ermittelt werden!", "Registry-Schlüssel nicht vorhanden!", "Platzhalter unbekannt!", "Fehler beim Codieren der Datei: ", "Fehler beim Schreiben von ""{0}""!", "Wollen Sie den Vorgang wiederholen?", "Bereichsindex kleiner 0!", "Bereichindex größer als Anzahl Bereiche vorhanden!", "Bereichsname muss mindestens ein Wort oder Zeichen enthalten!", "Bereichsindex außerhalb zulässigem Bereich!", "Code muss mindestens 8 Zeichen lang sein!", "Fehlerhafter Zugriff auf die Klasse INI.File.", "Der Bereichsname {0} ist ungültig. Folgende Zeichen dürfen nicht enthalten sein: ""{1}""", "Wiederholen?"}
                    ResultCultureName = "de"
                Case Else
                    asValues = {"Copyright", "Version", "No Section selected!", "File can not be opened in write mode!", "Error occurred while writing to the file", "File can not be opened", "Backup file could not be created!", "File does not exist!", "Instance must not be used more than once!", "Unknown file type!", "Section not found!", "Special shell folder.", "Path cannot be resolved.", "Placeholder can not be determined!", "Registry key does not exist!", "Unknown placeholder", "Error occurred while encoding the file: ", "Error writing of ""{0}"" occurred!", "Try again?", "Section index lower 0!", "Section index greater than count sections!", "Section name must contain a word or character!", "Index out of range!", "Code must be at least 8 characters long!", "Improper access to the class INI.File.", "The section name {0} is invalid. The following characters must not be included: ""{1}""", "Try again?"}
                    ResultCultureName = ""
            End Select
            Return asValues
        End Function

#End Region

#Region " Events "

        ''' <summary>
        ''' Ein Bereich wurde geändert oder die Datei beruht auf eine neue INI-Datei
        ''' </summary>
        Public Event Modified(ByVal sender As FileBase, ByVal e As INIEventArgs)
        ''' <summary>
        ''' Every change notification marks the file dirty and restarts the autosave timer before
        ''' the event is raised. SaveTimerInstall stops and restarts an existing timer, so each
        ''' further change pushes the next autosave a full interval later. When AutoSave is off,
        ''' only the flag and the event take effect.
        ''' </summary>
        Protected Friend Sub OnModified(ByVal e As INIEventArgs)
            mv_bDirty = True
            SaveTimerInstall()
            RaiseEvent Modified(Me, e)
        End Sub

        ''' <summary>
        ''' Der gesuchte Bereich wurde nicht gefunden.
        ''' </summary>
        ''' <param name="sender">Datei, in der der Bereich gesucht wurde.</param>
        ''' <param name="e">Event-Parameter.</param>
        Public Event SectionNotFound(ByVal sender As FileBase, ByVal e As INIEventArgs)
        ''' <summary>
        ''' Raised by Item and by the Section setter when a lookup by name or index fails, in
        ''' addition to the entry in [Error].
        ''' </summary>
        Protected Friend Sub OnSectionNotFound(ByVal e As INIEventArgs)
            RaiseEvent SectionNotFound(Me, e)
        End Sub

        ''' <summary>
        ''' Raised at the end of LoadByEvent and ReLoad, after the sections have been replaced and
        ''' each old section has received its own OnAutoLoad notification.
        ''' </summary>
        Public Event AutoLoaded(ByVal sender As FileBase, ByVal e As INIEventArgs)

        ''' <summary>
        ''' AutoLoadModified and AutoSaveModified are raised only when the matching property
        ''' actually changes value. AutoSaveIntervalModified is raised on every successful
        ''' SaveInterval assignment.
        ''' </summary>
        Public Event AutoLoadModified(ByVal sender As FileBase, ByVal e As INIEventArgs)
        Public Event AutoSaveModified(ByVal sender As FileBase, ByVal e As INIEventArgs)
        Public Event AutoSaveIntervalModified(ByVal sender As FileBase, ByVal e As INIEventArgs)

#End Region

#Region " Class-Specific "

        ''' <summary>
        ''' Zeigt die Versionsnummern der Bibliotheken und die Copyright-Meldung an.
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Public Overridable Sub About()
            MessageBox.Show(_Resources(0) + ": " + mv_Copyright + Environment.NewLine + _Resources(1) + ": " + Version().ToString(), "FileBase", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Sub

        ''' <summary>
        ''' Backup erstellen
        ''' </summary>
        ''' <remarks></remarks>
        Public Property Backup() As Boolean
            Get
                Return mv_bBackup
            End Get
            Set(ByVal bValue As Boolean)
                ' Only read by the FileName setter. After the file has been read and before
                ' parsing, it copies the file to the same path with extension .bak.
                mv_bBackup = bValue
            End Set
        End Property

        ''' <summary>
        ''' Turns a pattern into code page 1252 bytes. XDecode passes bytes back unchanged. Both are
        ''' Overridable so a derived class can supply its own transformation.
        ''' </summary>
        Protected Overridable Function XEncode(ByVal sPattern As String) As Byte()
            Dim oEncoder As Encoding = Encoding.GetEncoding(1252)
            Return oEncoder.GetBytes(sPattern)
        End Function

        Protected Overridable Function XDecode(ByVal aPattern() As Byte) As Byte()
            Return aPattern
        End Function

        ''' <summary>
        ''' The base class treats every input as plain code page 1252 text and records UnCoded, so
        ''' loading with the base class always reports an uncoded file. Derived classes override
        ''' this to recognize coded data and set mv_CodeType accordingly.
        ''' </summary>
        Protected Overridable Function Decode(ByVal aCodeTable() As Byte) As String
            mv_CodeType = CodeType.UnCoded
            Dim oEncoder As Encoding = Encoding.GetEncoding(1252)
            Return oEncoder.GetString(aCodeTable)
        End Function

        ''' <summary>
        ''' Rohdaten verschlüsseln
        ''' </summary>
        ''' <param name="sContent">Klartextdaten</param>
        ''' <param name="lCodec">Codec für die Verschlüsselung</param>
        ''' <returns>Codierte Daten</returns>
        Protected Overridable Function Encode(ByVal sContent As String, ByVal lCodec As CodeType) As Byte()
            ' The base version writes plain code page 1252 bytes whatever lCodec says. Derived
            ' classes override it to produce coded output for the requested codec.
            Dim oEncoder As Encoding = Encoding.GetEncoding(1252)
            Return oEncoder.GetBytes(sContent)
        End Function

        Public Property CodeType() As CodeType
            Get
                Return mv_CodeType
            End Get
            Set(ByVal eValue As CodeType)
                ' Values other than UnCoded, Code1 and Code2 fall into the empty Case Else and are
                ' ignored. Assigning the current value does nothing. A real change sets IsChanged,
                ' which runs OnModified: the file is marked dirty, autosave restarts and Modified
                ' is raised.
                Select Case eValue
                    Case CodeType.UnCoded, CodeType.Code1, CodeType.Code2
                        If mv_CodeType <> eValue Then
                            mv_CodeType = eValue
                            IsChanged = True
                        End If
                    Case Else
                End Select
            End Set
        End Property

#Region " AutoSave "

        Public Property SaveInterval() As Integer
            Get
                ' The timer works in milliseconds while this property works in seconds. The
                ' default 30000 ms reads as 30. The setter only stores whole multiples of 1000, so
                ' the division is exact.
                Return CInt(_SaveInterval / 1000)
            End Get
            Set(ByVal lValue As Integer)
                ' Example: 45 stores 45000 ms. Values above 2147483 overflow the Integer
                ' multiplication before anything is stored. A running timer takes the new interval
                ' at once. An exception from Interval, which must be greater than zero, is
                ' swallowed; the event is then skipped, but _SaveInterval keeps the new value.
                _SaveInterval = lValue * 1000
                Try
                    If _Timer IsNot Nothing Then _Timer.Interval = _SaveInterval
                    RaiseEvent AutoSaveIntervalModified(Me, New INIEventArgs(INIEventArgs.EventCreator.INIFile, INIEventArgs.EventAction.SaveIntervalModified))
                Catch
                End Try
            End Set
        End Property

        Public Property AutoSave() As Boolean
            Get
                Return _AutoSave
            End Get
            Set(ByVal bValue As Boolean)
                ' Assigning the current value returns without an event. _AutoSave is set before
                ' TimeSave runs, because TimeSave checks it. Turning AutoSave on with pending
                ' changes saves at once and starts the timer. Turning it on for a clean file goes
                ' to SaveTimeDeInstall instead, so no timer runs until the next OnModified.
                If bValue = _AutoSave Then Exit Property
                _AutoSave = bValue
                If bValue AndAlso mv_bDirty Then
                    TimeSave()
                    SaveTimerInstall()
                Else
                    SaveTimeDeInstall()
                End If
                RaiseEvent AutoSaveModified(Me, New INIEventArgs(INIEventArgs.EventCreator.INIFile, INIEventArgs.EventAction.AutoSaveModified))
            End Set
        End Property

        ''' <summary>
        ''' The System.Timers.Timer callback runs on a worker thread. With no sections the timer is
        ''' removed. With AutoSave on, changes pending and a file name set, it saves; the timer is
        ''' removed only when Save reports True, so a failed save is retried on the next tick. With
        ''' nothing pending, the timer keeps ticking.
        ''' </summary>
        Protected Sub TimeSave(ByVal sender As Object, ByVal e As ElapsedEventArgs)
            If _aSections.Count = 0 Then
                SaveTimeDeInstall()
                Exit Sub
            End If

            If _AutoSave AndAlso IsChanged AndAlso Not String.IsNullOrEmpty(mv_sFile) Then
                If Save(False) Then SaveTimeDeInstall() 'Nur wenn keine Fehler aufgetreten sind.
            End If
        End Sub

        ''' <summary>
        ''' Same conditions as the timer callback, but it saves at once and leaves the timer as it
        ''' is. The AutoSave setter calls it to write pending changes when autosave is switched on.
        ''' </summary>
        Protected Sub TimeSave()
            If _aSections.Count = 0 Then
                SaveTimeDeInstall()
                Exit Sub
            End If

            If _AutoSave AndAlso IsChanged AndAlso Not String.IsNullOrEmpty(mv_sFile) Then
                Save(False)
            End If
        End Sub

        ''' <summary>
        ''' Does nothing while AutoSave is off. An existing timer is stopped and started again,
        ''' which restarts its countdown. Otherwise a new timer is created with the current
        ''' _SaveInterval and TimeSave as its handler. It uses the same lock as SaveTimeDeInstall,
        ''' so removing and restarting the timer from different threads cannot interleave.
        ''' </summary>
        Protected Sub SaveTimerInstall()
            If Not _AutoSave Then Exit Sub
            SyncLock _TimerDeInstall
                If _Timer IsNot Nothing Then
                    _Timer.Stop()
                    _Timer.AutoReset = True
                Else
                    _Timer = New Timers.Timer(_SaveInterval)
                    AddHandler _Timer.Elapsed, AddressOf TimeSave
                End If
                _Timer.Start()
            End SyncLock
        End Sub

        ''' <summary>
        ''' Stops, unhooks, disposes and clears the timer under the shared lock, so the next
        ''' SaveTimerInstall builds a fresh one. It does nothing when no timer exists.
        ''' </summary>
        Protected Sub SaveTimeDeInstall()
            SyncLock _TimerDeInstall
                If _Timer IsNot Nothing Then
                    _Timer.Stop()
                    RemoveHandler _Timer.Elapsed, AddressOf TimeSave
                    _Timer.Close()
                    _Timer.Dispose()
                    _Timer = Nothing
                End If
            End SyncLock
        End Sub

#End Region

        ''' <summary>
        ''' Returns the construction time until a file is loaded. After that it is the file's
        ''' LastWriteTime as read by the FileName setter, and after a reload it is copied from the
        ''' staging instance. LoadByEvent compares it with the file on disk to skip notifications
        ''' that bring nothing newer.
        ''' </summary>
        Public ReadOnly Property SaveTime As DateTime
            Get
                Return _FileTime
            End Get
        End Property

#Region " AutoLoad "

        Public Property AutoLoad() As Boolean
            Get
                Return _AutoLoad
            End Get
            Set(ByVal bValue As Boolean)
                Const AutoLoadTrue As Boolean = True

                ' An unchanged value returns without raising AutoLoadModified. Turning AutoLoad
                ' off disposes the watcher.
                If bValue = _AutoLoad Then Exit Property
                _AutoLoad = bValue
                If bValue = False Then
                    ' WatcherInstall returns without a watcher while no file name is set, and the
                    ' FileName setter does not install one. So FileName has to be set before
                    ' AutoLoad is turned on.
                    WatcherDeInstall()
                Else
                    If bValue = AutoLoadTrue Then WatcherInstall()
                End If
                RaiseEvent AutoLoadModified(Me, New INIEventArgs(INIEventArgs.EventCreator.INIFile, INIEventArgs.EventAction.AutoLoadModified))
            End Set
        End Property

        ''' <summary>
        ''' One watcher per instance, created on first use. The Changed handler is attached only at
        ''' creation, so repeated installs do not subscribe twice. Path is set to the file's
        ''' directory and Filter to its bare name, so only that file's events arrive. BeginInit and
        ''' EndInit apply the settings together.
        ''' </summary>
        Protected Sub WatcherInstall()
            If String.IsNullOrEmpty(mv_sFile) Then Exit Sub

            SyncLock _SyncIOWatcher
                If _IOWatcher Is Nothing Then
                    _IOWatcher = New FileSystemWatcher()
                    AddHandler _IOWatcher.Changed, AddressOf LoadByEvent
                End If

                Try
                    _IOWatcher.BeginInit()
                    _IOWatcher.Path = System.IO.Path.GetDirectoryName(mv_sFile)
                    _IOWatcher.Filter = System.IO.Path.GetFileName(mv_sFile)
                    _IOWatcher.EnableRaisingEvents = True
                Finally
                    _IOWatcher.EndInit()
                End Try
            End SyncLock
        End Sub

        ''' <summary>
        ''' Disables events, detaches LoadByEvent and disposes the watcher under _SyncIOWatcher. The
        ''' field is cleared, so a later WatcherInstall creates and hooks a new watcher.
        ''' </summary>
        Protected Sub WatcherDeInstall()
            If _IOWatcher Is Nothing Then Exit Sub

            SyncLock _SyncIOWatcher
                Try
                    _IOWatcher.BeginInit()
                    _IOWatcher.EnableRaisingEvents = False
                    RemoveHandler _IOWatcher.Changed, AddressOf LoadByEvent
                Finally
                    _IOWatcher.EndInit()
                End Try
                _IOWatcher.Dispose()
                _IOWatcher = Nothing
            End SyncLock
        End Sub

        Protected Property WatcherSuspend As Boolean
            Get
                Return _WatcherSuspend
            End Get
            Set(value As Boolean)
                ' Pauses or resumes change events without disposing the watcher. Exceptions are
                ' swallowed, and EndInit in the Finally block still runs after Exit Try. The flag
                ' is stored even when no watcher exists. WatcherInstall always enables events and
                ' does not look at this flag.
                If value = _WatcherSuspend Then Exit Property
                If _IOWatcher IsNot Nothing Then
                    Try
                        _IOWatcher.BeginInit()
                        _IOWatcher.EnableRaisingEvents = Not value
                        Exit Try
                    Catch
                    Finally
                        _IOWatcher.EndInit()
                    End Try
                End If
                _WatcherSuspend = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Daten einlesen
        ''' </summary>
        ''' <returns>FileBase-Objekt</returns>
        ''' <remarks>
        ''' ACHTUNG! Basisklasse liefert unbrauchbares Ergebnis! Von FileBase abgeleitete Klasse MUSS diese Methode überschreiben.
        ''' </remarks>
        Protected Overridable Function _InternLoad() As FileBase
            ' Loads the current file into a separate new instance through the FileName setter.
            ' LoadByEvent and ReLoad use that instance as a staging copy and take its sections
            ' only if LoadSuccess is True, so a failed read never disturbs the data already in
            ' memory. Derived classes override it to return their own type.
            Return New FileBase(mv_sFile) '<-Only for basis library
        End Function

        Public ReadOnly Property LoadSuccess As Boolean
            Get
                ' True only after a stream constructor or the FileName setter has finished reading
                ' and parsing. The FileName setter resets it to False before it starts.
                Return _LoadSuccess
            End Get
        End Property

        ''' <summary>
        ''' Points the active section at its counterpart in the current section list.
        ''' </summary>
        Private Sub RebindActiveSection()
            ' After a reload the old active Section object is no longer in _aSections, so its name
            ' is looked up in the new list without logging an error. An unnamed active section
            ' maps to entry 0, the unnamed leading block that LoadFromMemory always creates.
            ' Example: if [Paths] was active and the new file lacks it, _ActiveSection becomes
            ' Nothing.
            If _ActiveSection Is Nothing Then Exit Sub
            If String.IsNullOrEmpty(_ActiveSection.Name) Then
                _ActiveSection = If(_aSections.Count > 0, _aSections(0), Nothing)
            Else
                _ActiveSection = Item(_ActiveSection.Name, False)
            End If
        End Sub

        ''' <summary>
        ''' Runs on a watcher thread. If _FileTime is not older than the file's LastWriteTime,
        ''' nothing new is on disk: the write was already loaded, or the event repeats one that was.
        ''' After a reload _FileTime equals that write time, so repeated Changed events for the same
        ''' write are skipped.
        ''' </summary>
        Protected Sub LoadByEvent(sender As Object, e As FileSystemEventArgs)
            SyncLock _LoadByEventSync
                Dim oLast As New FileInfo(e.FullPath)
                If _FileTime >= oLast.LastWriteTime Then Exit Sub
                Dim oFile As FileBase
                Dim lLoad As Integer = 0
                ' The writer may still hold the file. Up to five loads are tried, 50 ms apart,
                ' which is four pauses. After the fifth failure the handler returns and the
                ' current sections remain.
                Do
                    oFile = _InternLoad()
                    If oFile.LoadSuccess Then Exit Do
                    oFile = Nothing
                    lLoad += 1
                    If lLoad = 5 Then Exit Sub
                    Thread.Sleep(50)
                Loop

                ' The old sections are kept in a local list so each can be told about its
                ' replacement after the swap.
                Dim aSections As New List(Of Section)()
                aSections.AddRange(_aSections)
                _aSections.Clear()

                ' Any type other than Array Or String makes Sections return the Section objects.
                ' Re-parenting them makes their later changes report to this instance instead of
                ' the discarded staging copy.
                Dim oSection() As Section = CType(oFile.Sections(vbArray Or VariantType.Object), Section())
                Dim lIndexSection As Integer
                For lIndexSection = 0 To oSection.GetUpperBound(0)
                    oSection(lIndexSection)._SetParent(Me)
                Next
                _aSections.AddRange(oSection)
                RebindActiveSection()
                _FileTime = oFile.SaveTime
                oFile = Nothing

                ' The sections now match the disk, so the dirty flag is cleared. Any edits not yet
                ' saved are dropped with the old sections.
                mv_bDirty = False

                Dim lIndex As Integer
                Dim oSectNew As Section
                ' Each old section gets OnAutoLoad with itself and the new section of the same
                ' name. If that name is gone, Item logs an error, raises SectionNotFound and
                ' oSectNew is Nothing. An unnamed old section also gets Nothing, because Item
                ' returns Nothing for empty names without logging.
                For lIndex = 0 To aSections.Count - 1
                    oSectNew = Item(aSections(lIndex).Name, True)
                    aSections(lIndex).OnAutoLoad(New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.AutoLoad, aSections(lIndex), oSectNew))
                Next
                aSections.Clear()

                RaiseEvent AutoLoaded(Me, New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.AutoLoad))
            End SyncLock
        End Sub

        ''' <summary>
        ''' Does the same swap as LoadByEvent, but on the caller's thread, with a single attempt, no
        ''' timestamp check and no lock. With a new file name it first calls Save(False) while
        ''' mv_sFile still names the old file, then switches the name. A failed load returns with
        ''' the sections unchanged.
        ''' </summary>
        Public Sub ReLoad(Optional sFile As String = Nothing)
            If Not String.IsNullOrEmpty(sFile) Then
                Save(False)
                mv_sFile = sFile
            End If

            Dim oFile As FileBase = _InternLoad()
            If Not oFile.LoadSuccess Then Exit Sub
            Dim aSections As New List(Of Section)()
            aSections.AddRange(_aSections)
            _aSections.Clear()

            Dim oSection() As Section = CType(oFile.Sections(vbArray Or VariantType.Object), Section())
            Dim lIndexSection As Integer
            For lIndexSection = 0 To oSection.GetUpperBound(0)
                oSection(lIndexSection)._SetParent(Me)
            Next
            _aSections.AddRange(oSection)
            RebindActiveSection()
            _FileTime = oFile.SaveTime
            oFile = Nothing

            mv_bDirty = False

            Dim lIndex As Integer
            Dim oSectNew As Section

            For lIndex = 0 To aSections.Count - 1
                oSectNew = Item(aSections(lIndex).Name, True)
                aSections(lIndex).OnAutoLoad(New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.AutoLoad, aSections(lIndex), oSectNew))
            Next
            aSections.Clear()

            RaiseEvent AutoLoaded(Me, New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.AutoLoad))
        End Sub

        ''' <summary>
        ''' Default member, so the instance can be indexed directly with a key name. It returns
        ''' whatever the active section's default member gives for sKey. With no active section it
        ''' logs ErrorSectionNotSelected and returns "".
        ''' </summary>
        Default Public ReadOnly Property Comment(ByVal sKey As String) As String
            Get
                Dim sKommentar As String

                If _ActiveSection IsNot Nothing Then
                    sKommentar = _ActiveSection(sKey)
                Else
                    [Error].Raise(-2147221497, _Resources(2), "FileBase.Comment", sKey)
                    sKommentar = ""
                End If
                Return sKommentar
            End Get
        End Property

        ''' <summary>
        ''' JoinLine pads key lines in the Standard type so that comments line up. With the default
        ''' 60, "Key=1" (5 characters) gets 54 spaces to reach 59, then " ;" puts the semicolon at
        ''' character 61. Lines of 59 or more characters get no padding.
        ''' </summary>
        Public Property CommentTabulator() As Integer
            Get
                Return mv_lCommentTabulator
            End Get
            Set(ByVal lValue As Integer)
                mv_lCommentTabulator = lValue
            End Set
        End Property

        Public Function Count() As Integer
            Return _aSections.Count
        End Function

        ''' <summary>
        ''' Sums Count() of every section. KeyCountEx gives the same kind of total split into
        ''' valued, empty and comment-only keys.
        ''' </summary>
        Public Function KeyCount() As Integer
            Dim lIndex As Integer
            Dim lResult As Integer

            If _aSections Is Nothing Then Return 0

            lResult = 0
            For lIndex = 0 To _aSections.Count - 1
                lResult += _aSections(lIndex).Count()
            Next
            Return lResult
        End Function

        ''' <summary>
        ''' Counts through each section's Keys array and skips sections whose array is Nothing or
        ''' empty. If _aSections is Nothing, it returns 0 before the ByRef counters are reset, so
        ''' they keep their incoming values.
        ''' </summary>
        Public Function KeyCountEx(ByRef KeyWithValue As Integer, Optional ByRef EmptyKeys As Integer = 0, Optional ByRef CommentsOnlyKeys As Integer = 0) As Integer
            Dim lTotal As Integer
            Dim lIndexArray As Integer
            Dim aoKeys() As Key
            Dim lIndexKey As Integer
            Dim oKey As Key
            Dim bCommentOnly, bEmpty As Boolean

            If _aSections Is Nothing Then Return 0

            lTotal = 0
            KeyWithValue = 0
            EmptyKeys = 0
            CommentsOnlyKeys = 0
            For lIndexArray = 0 To _aSections.Count - 1
                aoKeys = _aSections(lIndexArray).Keys
                If aoKeys Is Nothing OrElse aoKeys.Length = 0 Then Continue For
                lTotal += aoKeys.Length
                For lIndexKey = 0 To aoKeys.GetUpperBound(0)
                    oKey = aoKeys(lIndexKey)
                    bCommentOnly = oKey.IsCommentOnly
                    bEmpty = oKey.IsEmpty
                    ' CInt(True) is -1 in Visual Basic, so subtracting it adds one. Example: keys
                    ' A comment-only, B empty, C neither give a total of 3, CommentsOnlyKeys 1,
                    ' EmptyKeys 1 and KeyWithValue 1. A key that is both comment-only and empty
                    ' counts in both groups but not as valued.
                    CommentsOnlyKeys -= CInt(bCommentOnly)
                    EmptyKeys -= CInt(bEmpty)
                    If Not (bCommentOnly Or bEmpty) Then KeyWithValue += 1
                    oKey = Nothing
                Next
            Next
            Return lTotal
        End Function

        Public Function CopyRight() As String
            Return mv_Copyright
        End Function

        ''' <summary>
        ''' Only acts on an instance with no file yet; otherwise the If is skipped and the function
        ''' returns its default False. A file that does not exist is created with a two-line ';'
        ''' header before loading; an existing file is loaded as is. Success means no new error was
        ''' raised while loading, so even a write-mode warning makes the result False.
        ''' </summary>
        Public Function Create(ByVal sFile As String) As Boolean
            Dim lErrorCount As Integer = [Error].Count()

            If String.IsNullOrEmpty(mv_sFile) Then
                If Not File.Exists(sFile) Then
                    Dim sInhalt As String

                    Try
                        sInhalt = ";" & IO.Path.GetFileName(sFile) & vbNewLine & ";" & Chr(169) & "2003-" & Year(DateAndTime.Now) & " Example Author"
                        My.Computer.FileSystem.WriteAllText(sFile, sInhalt, False, Encoding.Default)
                    Catch ex As Exception
                        [Error].Raise(-2147221496, ex.Message, "Create", sFile)
                        Return False
                    End Try
                End If

                FileName = sFile
                If [Error].Count() = lErrorCount Then
                    ' The freshly created or loaded file is marked modified, which also starts the
                    ' autosave timer when AutoSave is on.
                    OnModified(New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.Create))
                    Return True
                Else
                    Return False
                End If
            End If
        End Function

        Public Property CreationDate() As DateTime
            Get
                Return mv_CreationDate
            End Get
            Set(ByVal dValue As DateTime)
                ' Any assignment, even the default date, turns the usage flag on.
                mv_CreationDate = dValue
                mv_bCreationDateUse = True
            End Set
        End Property

#End Region

#Region " Instance-Specific "

        ''' <summary>
        ''' Finds the path to the program files installed on this system.
        ''' </summary>
        ''' <returns>Path or empty string</returns>
        ''' <remarks></remarks>
        Public Function FFPath() As String
            ' A Static local in an instance method is kept per instance, so the first non-empty
            ' path is reused by later calls on the same object. An empty result is not kept, so
            ' each call repeats the lookups until one succeeds. Several per-user values are tried
            ' in order, then the shell open command, then the App Paths entry.
            Static sFFPath As String = Nothing

            If Not String.IsNullOrEmpty(sFFPath) Then Return sFFPath

            sFFPath = RegRead("HKEY_CURRENT_USER\Software\Example Imaging Vendor\FixFoto", "Path", "")
            If String.IsNullOrEmpty(sFFPath) Then
                sFFPath = RegRead("HKEY_CURRENT_USER\Software\Example Imaging Vendor\FixFoto", "X64Path", "")
                If String.IsNullOrEmpty(sFFPath) Then
                    sFFPath = RegRead("HKEY_CURRENT_USER\Software\FixFoto", "InstPath", "")
                    If String.IsNullOrEmpty(sFFPath) Then
                        sFFPath = RegRead("HKEY_CURRENT_USER\.Default\Software\FixFoto", "InstPath", "")
                        If String.IsNullOrEmpty(sFFPath) Then
                            sFFPath = RegRead("HKEY_LOCAL_MACHINE\SOFTWARE\CLASSES\Applications\FixFoto.exe\shell\open\command", "", "")
                            If Not String.IsNullOrEmpty(sFFPath) Then
                                Try
                                    ' The command line is cut just before the executable name,
                                    ' dropping the separator character in front of it. If the name
                                    ' is not found, IndexOf returns -1 and Substring(0, -2)
                                    ' throws. The same happens when the name is at index 0. Both
                                    ' cases jump to the App Paths lookup.
                                    sFFPath = sFFPath.Substring(0, sFFPath.IndexOf("FIXFOTO.EXE", StringComparison.Ordinal) - 1)
                                Catch
                                    GoTo CalculateDefault
                                End Try
                            Else
CalculateDefault:
                                ' The App Paths "Path" value is used as is. If it is empty, the
                                ' default value, a full executable path, is cut like the command
                                ' line above but with a case-insensitive search; when that fails
                                ' the result is Nothing.
                                sFFPath = RegRead("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\FixFoto.exe", "Path", "")
                                If String.IsNullOrEmpty(sFFPath) Then
                                    sFFPath = RegRead("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\FixFoto.exe", "", "")
                                    If Not String.IsNullOrEmpty(sFFPath) Then
                                        Try
                                            sFFPath = sFFPath.Substring(0, sFFPath.IndexOf("Fixfoto.exe", StringComparison.OrdinalIgnoreCase) - 1)
                                        Catch
                                            sFFPath = Nothing
                                        End Try
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            Return sFFPath
        End Function


        ''' <summary>
        ''' Finds the path of the FixFoto data files.
        ''' </summary>
        ''' <returns>Path or empty string</returns>
        ''' <remarks></remarks>
        Public Function FFDataPath() As String
            ' The function name serves as the result variable. The per-user data path is
            ' preferred; if it is empty, the program path from FFPath is used. This value is not
            ' kept between calls.
            FFDataPath = RegRead("HKEY_CURRENT_USER\Software\Example Imaging Vendor\FixFoto", "DataPath", "")
            If String.IsNullOrEmpty(FFDataPath) Then FFDataPath = FFPath()
        End Function

        Protected Function RegRead(ByVal sPfad As String, ByVal sKey As String, ByVal sDefault As String) As String
            Try
                ' Registry.GetValue returns Nothing when the key does not exist and sDefault when
                ' only the value is missing. TryCast gives Nothing for non-string values such as
                ' DWORDs. Exceptions also become Nothing, so callers can get Nothing instead of
                ' sDefault.
                Return TryCast(My.Computer.Registry.GetValue(sPfad, sKey, sDefault), String)
            Catch ex As NullReferenceException
                Return Nothing
            Catch ex2 As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Name der bearbeitenden Datei
        ''' </summary>
        ''' <remarks></remarks>
        Public Overridable Property FileName() As String
            Get
                Return mv_sFile
            End Get
            Set(ByVal Value As String)
                Const cn = "FileBase.FileName"
                Dim oRawData() As Byte
                Dim lRetry As Integer
                Dim lAnzahl As Integer
                Dim oFileInfo As FileInfo
                Dim oFileStream As FileStream

                ' An instance loads a file only once. With a name already set, this raises
                ' ErrorOneInstance and changes nothing; ReLoad is the way to switch files.
                If String.IsNullOrEmpty(mv_sFile) Then
                    ' Reset first, so a missing file or a read error leaves LoadSuccess False.
                    _LoadSuccess = False
                    If File.Exists(Value) Then
                        mv_sFile = Value
                        oFileInfo = New FileInfo(Value)
                        ' The file's own write time becomes the baseline that LoadByEvent compares
                        ' against.
                        _FileTime = oFileInfo.LastWriteTime
                        ' Unless the instance is read-only, a read-only file attribute or a drive
                        ' with no free space is reported as ErrorNoWriteMode. So is any exception
                        ' from these checks. Loading continues either way.
                        If Not mv_bReadOnly Then
                            Try
                                If oFileInfo.IsReadOnly OrElse My.Computer.FileSystem.GetDriveInfo(Value).TotalFreeSpace = 0 Then
                                    [Error].Raise(-2147221495, _Resources(3), cn, Value)
                                End If
                            Catch ex As Exception
                                [Error].Raise(-2147221495, _Resources(3), cn, Value)
                            End Try
                        End If

                        'Open the file for reading, retry while it's locked
                        lRetry = 0
                        ' An IOException, such as the file being locked by a writer, is retried up
                        ' to 15 times with 10 ms pauses; that is 14 pauses, about 140 ms. Any
                        ' other exception ends the load at once with ErrorFileCantOpen.
                        Do
                            Try
                                ' FileShare.Read lets other readers open the file at the same time
                                ' but keeps writers out while it is open.
                                oFileStream = New FileStream(Value, FileMode.Open, FileAccess.Read, FileShare.Read, &H1000)
                                Dim lLength As Integer
                                Dim lChunks As Integer
                                Dim lRemainderBytes As Integer
                                Dim lPos As Integer

                                Try
                                    lLength = CInt(oFileStream.Length)
                                    ReDim oRawData(lLength - 1)
                                    ' Example: 10000 bytes gives 10000 >> 12 = 2 full chunks of
                                    ' 4096 and a remainder of 1808. An empty file gives an empty
                                    ' array and no reads.
                                    lChunks = lLength >> 12             '/4096
                                    lRemainderBytes = lLength Mod &H1000    'mod 4096
                                    lPos = 0
                                    Try
                                        For lAnzahl = 0 To lChunks - 1
                                            oFileStream.Read(oRawData, lPos, &H1000)
                                            lPos += &H1000
                                        Next
                                        If lRemainderBytes > 0 Then
                                            oFileStream.Read(oRawData, lPos, lRemainderBytes)
                                        End If
                                    Catch ex As Exception
                                        ' The message comes from _Resources(4). Exit Property
                                        ' still runs both Finally blocks. mv_sFile already holds
                                        ' the new name at this point, so the instance cannot load
                                        ' another file, and LoadSuccess stays False.
                                        [Error].Raise(-2147221496, _Resources(4) & ": " & ex.Message, cn, mv_sFile)
                                        Exit Property
                                    Finally
                                        oFileStream.Close()
                                    End Try
                                Finally
                                    If oFileStream IsNot Nothing Then oFileStream.Dispose()
                                End Try

                                oRawData = My.Computer.FileSystem.ReadAllBytes(Value)
                                Exit Do
                            Catch ex As IO.IOException
                                lRetry += 1
                                If lRetry = 15 Then
                                    [Error].Raise(-2147221496, _Resources(5) & ": " & ex.Message, cn, Value)
                                    Exit Property
                                End If
                                Thread.Sleep(10)
                            Catch ex As Exception
                                [Error].Raise(-2147221496, _Resources(5) & ": " & ex.Message, cn, Value)
                                Exit Property
                            End Try
                        Loop
                        ' The copy is made after reading and before parsing, and it overwrites an
                        ' older backup. Example: C:\cfg\app.ini is copied to C:\cfg\app.bak. If
                        ' the copy fails, the error is logged and loading goes on.
                        If mv_bBackup Then
                            Try
                                My.Computer.FileSystem.CopyFile(Value, IO.Path.ChangeExtension(Value, ".bak"), True)
                            Catch ex As Exception
                                [Error].Raise(-2147221496, _Resources(6), cn, Value)
                            End Try
                        End If


                        ' LoadSuccess becomes True even if the write-mode check or the backup
                        ' logged an error.
                        LoadFromMemory(Decode(oRawData))
                        _LoadSuccess = True
                    Else
                        ' A missing file leaves mv_sFile empty, so FileName can be assigned again
                        ' later.
                        [Error].Raise(-2147221494, _Resources(7), cn, Value)
                    End If
                Else
                    [Error].Raise(-2147221493, _Resources(8), cn, Value)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Datei laden
        ''' </summary>
        ''' <param name="sINIContent">String mit Datei</param>
        ''' <remarks></remarks>
        Public Overridable Sub LoadFromMemory(ByVal sINIContent As String)
            Dim sContentLines, sContents As String()
            Dim lLine, lIndex As Integer
            Dim oSection As Section
            Dim lTrennerIndex As Integer

            sINIContent = vbNewLine & sINIContent
            ' Example: "a=1" CR LF "[S]" CR LF "b=2" gives the chunks CR LF "a=1" and "S]" CR LF
            ' "b=2". The first becomes an unnamed section with key a, the second section S with
            ' key b. Only CR LF separates lines; text with bare LF is not split into lines.
            sContents = sINIContent.Split(New String() {vbNewLine & "["}, StringSplitOptions.None)
            For lLine = 0 To _aSections.Count - 1
                ' Old sections that still point to this instance are detached, so they stop
                ' reporting changes to it.
                If _aSections(lLine).Parent Is Me Then _aSections(lLine).Parent = Nothing
            Next
            _aSections.Clear()
            ' The capacity is set to the number of chunks up front, since each chunk becomes
            ' exactly one section; TrimExcess releases any surplus afterwards.
            _aSections.Capacity = sContents.Length
            For lLine = 0 To sContents.GetUpperBound(0)
                oSection = New Section([Error], Me)
                _aSections.Add(oSection)
                With oSection
                    .INIType = mv_lType
                    sContentLines = sContents(lLine).Split(New String() {vbNewLine}, StringSplitOptions.None)
                    If sContentLines IsNot Nothing AndAlso sContentLines.Length > 0 Then
                        ' The name is the text before the first "]". Anything after it on the
                        ' header line is dropped. A header without "]", such as "[Broken", leaves
                        ' the section unnamed.
                        lTrennerIndex = sContentLines(0).IndexOf("]"c)
                        If lTrennerIndex > -1 Then
                            ._Name = sContentLines(0).Substring(0, lTrennerIndex)
                        End If
                        For lIndex = 1 To sContentLines.GetUpperBound(0)
                            ' Every line after the header, blank and comment lines included,
                            ' becomes a Key through SplitLine, so they are kept in order when the
                            ' file is written back.
                            .KeyFill(SplitLine(sContentLines(lIndex)))
                        Next
                    End If
                End With
            Next
            _aSections.TrimExcess()
            If _aSections.Count > 0 Then
                ' After a load the unnamed leading block is active, because LoadFromMemory creates
                ' it from the first chunk.
                _ActiveSection = _aSections(0)
            Else
                _ActiveSection = Nothing
            End If
        End Sub

        Public Overridable Sub LoadFromMemory(ByVal aArray() As Byte)
            LoadFromMemory(Decode(aArray))
        End Sub

        ''' <summary>
        ''' Get paths of special shell folders by name.
        ''' </summary>
        ''' <param name="sVariable">Name of special path variable</param>
        ''' <returns>String path</returns>
        ''' <remarks></remarks>
        Public Shared Function GetSpecialFolderPath(ByVal sVariable As String) As String
            ' The lowercased name selects the folder, so casing does not matter. An unknown name
            ' returns "". sVariable must not be Nothing, because ToLower is called on it directly.
            Select Case sVariable.ToLower()
                Case "mydocuments"                  'The user's My Documents folder.
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                Case "desktop", "desktopdirectory"  'The directory used to physically store file objects on the desktop.
                    'Do not confuse this directory with the Desktop folder itself, which is a virtual folder.
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
                Case "mypictures"                   'The "My Pictures" folder. A typical path is C:\Documents and Settings\username\My Documents\My Pictures.
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.MyPictures)
                Case "personal"                     '\My Documents
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                Case "mymusic"                      '\My Music 
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.MyMusic)
                Case "system"                       'The Windows System folder.
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.System)
                Case "programfiles"                 'The Program Files folder.
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
                Case "temp"                         'Not found SpecialFolder
                    ' ExpandEnvironmentVariables leaves "%temp%" unchanged when the variable is
                    ' not defined.
                    Return System.Environment.ExpandEnvironmentVariables("%temp%")
                Case "favorites"                    '\Favorites
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.Favorites)
                Case "nethood"
                    'Folder: Not found SpecialFolder
                    Try
                        ' When the key is missing, GetValue returns Nothing and ToString throws.
                        ' The Catch turns that into "", like every registry-based branch here.
                        Return My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Explorer\User Shell Folders", "NetHood", "").ToString()
                    Catch ex As Exception
                        Return ""
                    End Try
                Case "printhood"
                    'Folder: Not found SpecialFolder
                    Try
                        Return My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Explorer\User Shell Folders", "PrintHood", "").ToString()
                    Catch ex As Exception
                        Return ""
                    End Try
                Case "applicationdata"              '\Application Data 
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
                Case "cookies"                      '\Cookies 
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.Cookies)
                Case "history"
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.History)
                Case "internetcache"
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.InternetCache)
                Case "localapplicationdata"         '\Local Settings\Application Data (non roaming)
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
                Case "programs"                     '\Programs
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.Programs)
                Case "recent"                       '\Recent
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.Recent)
                Case "sendto"                       '\SendTo
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.SendTo)
                Case "startmenu"                    '\Start Menu 
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.StartMenu)
                Case "startup"                      '\Start Menu\Programs\Startup
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.Startup)
                Case "templates"                    '\Templates
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.Templates)
                Case "myvideo"
                    Try
                        Return My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Explorer\User Shell Folders", "My Video", "").ToString()
                    Catch ex As Exception
                        Return ""
                    End Try
                Case "mycontacts"
                    Try
                        Return My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Explorer\User Shell Folders", "{56784854-C6CB-462B-8169-88E350ACB882}", "").ToString()
                    Catch ex As Exception
                        Return ""
                    End Try
                Case "mydownloads"
                    Try
                        Return My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Explorer\User Shell Folders", "{374DE290-123F-4565-9164-39C4925E467B}", "").ToString()
                    Catch ex As Exception
                        Return ""
                    End Try
                Case "allusersdesktop", "commondesktop"
                    Try
                        Return My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\explorer\User Shell Folders", "Common Desktop", "").ToString()
                    Catch ex As Exception
                        Return ""
                    End Try
                Case "allusersstartmenu", "commonstartmenu"
                    Try
                        Return My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\explorer\User Shell Folders", "Common Start Menu", "").ToString()
                    Catch ex As Exception
                        Return ""
                    End Try
                Case "allusersprograms", "commonprograms"
                    Try
                        Return My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\explorer\User Shell Folders", "Common Programs", "").ToString()
                    Catch ex As Exception
                        Return ""
                    End Try
                Case "allusersstartup", "commonstartup"
                    Try
                        Return My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\explorer\User Shell Folders", "Common Startup", "").ToString()
                    Catch ex As Exception
                        Return ""
                    End Try
                Case "commondocuments"
                    Try
                        Return My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\explorer\User Shell Folders", "Common Documents", "").ToString()
                    Catch ex As Exception
                        Return ""
                    End Try
                Case "commontemplates"
                    Try
                        Return My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\explorer\User Shell Folders", "Common Templates", "").ToString()
                    Catch ex As Exception
                        Return ""
                    End Try
                Case "commonmusic"
                    Try
                        Return My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\explorer\User Shell Folders", "CommonMusic", "").ToString()
                    Catch ex As Exception
                        Return ""
                    End Try
                Case "commonpictures"
                    Try
                        Return My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\explorer\User Shell Folders", "CommonPictures", "").ToString()
                    Catch ex As Exception
                        Return ""
                    End Try
                Case "commonvideo"
                    Try
                        Return My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\explorer\User Shell Folders", "CommonVideo", "").ToString()
                    Catch ex As Exception
                        Return ""
                    End Try
                Case "commondownloads"
                    Try
                        Return My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\explorer\User Shell Folders", "{3D644C9B-1FB8-4f30-9B45-F670235F79C0}", "").ToString()
                    Catch ex As Exception
                        Return ""
                    End Try
                Case "commonapplicationdata"
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
                Case "commonprogramfiles"
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles)
                Case Else
                    Return ""
            End Select
        End Function

        ''' <summary>
        ''' Typ des Dateiformats
        ''' </summary>
        ''' <remarks></remarks>
        Public Property INIType() As Typ
            Get
                Return mv_lType
            End Get
            Set(ByVal Value As Typ)
                ' The Standard type scans two delimiter pairs, braces and percent signs. The other
                ' two types scan percent signs only. Assigning a type replaces any custom
                ' Placeholder setting.
                Select Case Value
                    Case Typ.Standard
                        mv_lType = Value
                        mv_aPlaceHolder = New String() {"{", "}", "%", "%"}
                    Case Typ.Windows, Typ.FixFoto
                        mv_lType = Value
                        mv_aPlaceHolder = New String() {"%", "%"}
                    Case Else
                        ' An unknown value logs ErrorUnknownFileType and leaves the type, the
                        ' delimiters and the sections as they were.
                        [Error].Raise(-2147221501, _Resources(9) + ": 0=Standard; 1=Simple; 2=FF!", "FileBase.INIType", Value.ToString)
                        Exit Property
                End Select
                Dim oSektion As Section

                ' Each section receives the new type, so its own parsing and output follow the
                ' file.
                For Each oSektion In _aSections
                    oSektion.INIType = mv_lType
                Next
            End Set
        End Property

        ''' <summary>
        ''' Datei wurde verändert
        ''' </summary>
        ''' <remarks></remarks>
        Public Property IsChanged() As Boolean
            Get
                Dim sekt As Section

                Try
                    ' The file flag is checked first. Otherwise the first changed section sets
                    ' mv_bDirty, so later calls return at once. Any exception, such as the list
                    ' being changed by another thread during For Each, gives False.
                    If mv_bDirty Then Return True

                    For Each sekt In _aSections
                        If sekt.IsChanged Then
                            mv_bDirty = True
                            Return True
                        End If
                    Next
                Catch ex As Exception
                    Return False
                End Try
                Return mv_bDirty
            End Get
            Set(ByVal Value As Boolean)
                Dim lIndex As Integer

                ' True goes through OnModified, which raises Modified and restarts autosave. False
                ' clears the file flag and every section's flag without raising an event.
                If Value Then
                    OnModified(New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.Modified))
                Else
                    mv_bDirty = False
                    For lIndex = 0 To _aSections.Count - 1
                        _aSections(lIndex).IsChanged = False
                    Next
                End If
            End Set
        End Property

#Region " Sections "

        ''' <summary>
        ''' Zugriff auf einen Bereich
        ''' </summary>
        ''' <param name="sSection">Name des Bereichs</param>
        ''' <remarks></remarks>
        Public ReadOnly Property Item(ByVal sSection As String, Optional ByVal ErrorLog As Boolean = True) As Section
            Get
                Dim oSekt As Section

                ' Empty or Nothing names return Nothing without an error, so the unnamed leading
                ' section can only be reached as Item(0). Matching is done by Section.Find.ByName.
                ' When duplicate names exist, List.Find returns the first.
                If String.IsNullOrEmpty(sSection) Then Return Nothing
                Dim oFind As New Section.Find(sSection)
                oSekt = _aSections.Find(AddressOf oFind.ByName)
                If oSekt Is Nothing Then
                    If ErrorLog Then
                        [Error].Raise(-2147221492, _Resources(10), "FileBase.Item", sSection)
                        OnSectionNotFound(New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.SearchSection, sSection))
                    End If
                End If
                Return oSekt
            End Get
        End Property

        ''' <summary>
        ''' Zugriff über Index
        ''' </summary>
        ''' <param name="lSection">Index des Bereichs</param>
        ''' <remarks></remarks>
        Public ReadOnly Property Item(ByVal lSection As Integer) As Section
            Get
                ' Indices outside 0 to Count-1 log the same "section not found" text as a missing
                ' name, with the index as detail, and return Nothing.
                If lSection < 0 Or lSection >= _aSections.Count Then
                    [Error].Raise(-2147221492, _Resources(10), "FileBase.Item", lSection.ToString)
                    OnSectionNotFound(New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.SearchSection, lSection.ToString))
                    Return Nothing
                Else
                    Return _aSections(lSection)
                End If
            End Get
        End Property

        'Key accessor within the active section.
        Public Property Key(ByVal sKey As String) As Object
            Get
                ' Reads and writes the key in the active section. With no active section, both
                ' accessors log ErrorSectionNotSelected; the getter returns Nothing.
                If _ActiveSection IsNot Nothing Then
                    Return _ActiveSection.Key(sKey)
                Else
                    [Error].Raise(-2147221497, _Resources(2), "FileBase.Key", sKey)
                    Return Nothing
                End If
            End Get
            Set(ByVal Value As Object)
                If _ActiveSection IsNot Nothing Then
                    _ActiveSection.Key(sKey) = Value
                Else
                    [Error].Raise(-2147221497, _Resources(2), "FileBase.Key", sKey & "=" & If(TypeOf Value Is String(), Join(CType(Value, String()), ", "),
                                                                                                    If(TypeOf Value Is Object, "Object::" & TypeName(Value),
                                                                                                       Value.ToString())))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Zugriff über Index
        ''' </summary>
        ''' <param name="lKey">Index of key within the active section.</param>
        ''' <remarks></remarks>
        Public Property Key(ByVal lKey As Integer) As Key
            Get
                ' Same as the by-name accessor, but with the key's position within the active
                ' section.
                If _ActiveSection IsNot Nothing Then
                    Return _ActiveSection.Key(lKey)
                Else
                    [Error].Raise(-2147221497, _Resources(2), "FileBase.Key", lKey.ToString)
                    Return Nothing
                End If
            End Get
            Set(ByVal oValue As Key)
                If Not _ActiveSection Is Nothing Then
                    _ActiveSection.Key(lKey) = oValue
                Else
                    [Error].Raise(-2147221497, _Resources(2), "FileBase.Key", lKey.ToString & "=" & oValue.Name)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Schlüssel in aktuellen Bereich löschen
        ''' </summary>
        ''' <param name="sKey">Name des Schlüssels, der gelöscht werden soll</param>
        ''' <remarks></remarks>
        Public Function KeyDelete(ByVal sKey As String) As Boolean
            ' Like all key members that follow, KeyDelete works on the active section only. With
            ' none selected it logs ErrorSectionNotSelected (_Resources(2)) and returns a neutral
            ' value instead of throwing.
            If _ActiveSection IsNot Nothing Then
                Return _ActiveSection.KeyDelete(sKey)
            Else
                [Error].Raise(-2147221497, _Resources(2), "FileBase.KeyDelete", sKey)
                Return False
            End If
        End Function

        ''' <summary>
        ''' Schlüssel in aktuellen Bereich löschen
        ''' </summary>
        ''' <param name="lKey">Index des Schlüssels, der gelöscht werden soll.</param>
        ''' <remarks></remarks>
        Public Function KeyDelete(ByVal lKey As Integer) As Boolean
            If _ActiveSection IsNot Nothing Then
                Return _ActiveSection.KeyDelete(lKey)
            Else
                [Error].Raise(-2147221497, _Resources(2), "FileBase.KeyDelete", lKey.ToString)
                Return False
            End If
        End Function

        ''' <summary>
        ''' Ist Schlüssel in aktuellen Bereich vorhanden?
        ''' </summary>
        ''' <param name="sKey">Name des Schlüssels</param>
        ''' <remarks></remarks>
        Public Function KeyExists(ByVal sKey As String) As Boolean
            ' The answer comes from the active section only. A key in another section is not found
            ' unless that section is selected first.
            If _ActiveSection IsNot Nothing Then
                Return _ActiveSection.KeyExists(sKey)
            Else
                [Error].Raise(-2147221497, _Resources(2), "FileBase.KeyExists", sKey)
                Return False
            End If
        End Function

        ''' <summary>
        ''' Ist Schlüssel in aktuellen Bereich vorhanden?
        ''' </summary>
        ''' <param name="lKey">Index des Schlüssels</param>
        ''' <remarks></remarks>
        Public Function KeyExists(ByVal lKey As Integer) As Boolean
            If _ActiveSection IsNot Nothing Then
                Return _ActiveSection.KeyExists(lKey)
            Else
                [Error].Raise(-2147221497, _Resources(2), "FileBase.KeyExists", lKey.ToString)
                Return False
            End If
        End Function

        ''' <summary>
        ''' Wert eines Schlüssels erfragen
        ''' </summary>
        ''' <param name="sKey">Name des Schlüssels</param>
        ''' <param name="NoMatch">Rückgabe bei Fehler</param>
        ''' <returns>Inhalt des Schlüsselwertes</returns>
        ''' <remarks></remarks>
        Public Function KeyExt(ByVal sKey As String, ByVal NoMatch As String) As String
            ' NoMatch is returned both when the section lacks the key and when no section is
            ' active. The caller gets its default either way; only [Error] shows the difference.
            If _ActiveSection IsNot Nothing Then
                Return _ActiveSection.KeyExt(sKey, NoMatch)
            Else
                [Error].Raise(-2147221497, _Resources(2), "FileBase.KeyExt", sKey)
                Return NoMatch
            End If
        End Function

        ''' <summary>
        ''' Wert eines Schlüssels erfragen
        ''' </summary>
        ''' <param name="sKey">Name des Schlüssels</param>
        ''' <param name="NoMatch">Rückgabe bei Fehler</param>
        ''' <returns>Inhalt des Schlüsselwertes</returns>
        ''' <remarks></remarks>
        Public Function KeyExt(ByVal sKey As String, ByVal NoMatch As Integer) As Integer
            If _ActiveSection IsNot Nothing Then
                Return _ActiveSection.KeyExt(sKey, NoMatch)
            Else
                [Error].Raise(-2147221497, _Resources(2), "FileBase.KeyExt", sKey)
                Return NoMatch
            End If
        End Function

        ''' <summary>
        ''' Wert eines Schlüssels erfragen
        ''' </summary>
        ''' <param name="sKey">Name des Schlüssels</param>
        ''' <param name="NoMatch">Rückgabe bei Fehler</param>
        ''' <returns>Inhalt des Schlüsselwertes</returns>
        ''' <remarks></remarks>
        Public Function KeyExt(ByVal sKey As String, ByVal NoMatch As Boolean) As Boolean
            If _ActiveSection IsNot Nothing Then
                Return _ActiveSection.KeyExt(sKey, NoMatch)
            Else
                [Error].Raise(-2147221497, _Resources(2), "FileBase.KeyExt", sKey)
                Return NoMatch
            End If
        End Function

        ''' <summary>
        ''' Array von Schlüsseln in einem Bereich anfordern, die den Suchstring beinhalten
        ''' </summary>
        ''' <param name="sExpression">Suchstring</param>
        ''' <param name="bExpression">Groß-/Kleinschreibung beachten.</param>
        ''' <returns>Gefundener Key-Array</returns>
        ''' <remarks></remarks>
        Public Function KeyFind(ByVal sExpression As String, ByVal bExpression As Boolean) As Key()
            ' Returns Nothing, not an empty array, when no section is active.
            If _ActiveSection IsNot Nothing Then
                Return _ActiveSection.KeyFind(sExpression, bExpression)
            Else
                [Error].Raise(-2147221497, _Resources(2), "FileBase.KeyFind", sExpression)
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Schlüssel des aktuellen Bereichs zurückgeben
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Keys() As Key()
            ' Returns Nothing when no section is active, whereas Values returns an empty array, so
            ' callers must check for Nothing here.
            If _ActiveSection IsNot Nothing Then
                Return _ActiveSection.Keys()
            Else
                [Error].Raise(-2147221497, _Resources(2), "FileBase.Keys", "")
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Normalizes the given path
        ''' </summary>
        ''' <param name="sPath">Path which should be normalized</param>
        ''' <remarks></remarks>
        Public Function NormPath(ByVal sPath As String) As String
            ' Placeholders are resolved first. A result containing "::" is rejected with "". A
            ' path starting with "\" gets the current directory's drive root. Any other path
            ' without ":" is joined to the loaded file's directory and therefore needs mv_sFile
            ' set. Example: with C:\cfg\app.ini loaded, "data\x.txt" becomes C:\cfg\data\x.txt.
            Dim sVolume As String
            Dim sFullPath As String = sPath

            sPath = Normalize(sPath)
            If String.IsNullOrEmpty(sPath) Then Return Nothing
            ' ReSharper disable once PossibleNullReferenceException
            If sPath.Contains("::") Then
                [Error].Raise(-2147221491, _Resources(11) & " " & _Resources(12), "FileBase.Normpath", sFullPath & "(" & sPath & ")")
                Return ""
            ElseIf Not sPath.Contains(":") Then      'wenn Laufwerks- bzw. Servername fehlen
                If sPath.StartsWith(IO.Path.DirectorySeparatorChar) Then
                    If sPath.Length > 1 Then
                        ' DriveInfo.Name is a root such as "D:\", so the leading separator is
                        ' dropped to avoid doubling it. Example: "\logs" becomes "D:\logs".
                        sPath = My.Computer.FileSystem.GetDriveInfo(My.Computer.FileSystem.CurrentDirectory).Name + sPath.Substring(1)
                    Else
                        sPath = My.Computer.FileSystem.GetDriveInfo(My.Computer.FileSystem.CurrentDirectory).Name
                    End If
                Else
                    sVolume = IO.Path.GetDirectoryName(mv_sFile)
                    ' GetDirectoryName returns "C:\" for a file in a drive root. The trailing
                    ' backslash is removed so that joining gives "C:\x" rather than "C:\\x".
                    If sVolume.EndsWith(IO.Path.DirectorySeparatorChar) Then sVolume = sVolume.TrimEnd("\"c)
                    sPath = sVolume & IO.Path.DirectorySeparatorChar & sPath
                End If
            End If
            ' FileInfo.FullName resolves "." and ".." segments and does not require the file to
            ' exist.
            Return My.Computer.FileSystem.GetFileInfo(sPath).FullName
        End Function

        ''' <summary>
        ''' Resolve all placeholders in String.
        ''' </summary>
        ''' <param name="sValue">String to normalize.</param>
        ''' <returns>String</returns>
        ''' <remarks></remarks>
        Public Function Normalize(ByVal sValue As String) As String
            ' Scans once per delimiter pair (Step 2 over the array). Names are tried in this
            ' order: the two fixed program-path names, the special folder names, the built-in
            ' names, and finally keys of a [Strings] section. Example (Standard type):
            ' "{mydocuments}\%temp%" has braces resolved in the first pass and percent signs in
            ' the second.
            Const cn = "FileBase.Normalize"
            Dim sPlatzhalter, sPfad, sRegPath, sFFPath, sFFDataPath, sPrev As String
            Dim iCheck As Integer
            Dim iCounter, iStart, iEnd, iPos As Integer

            'Precheck: Do all possible placeholders but only one time.
            For iCounter = 0 To mv_aPlaceHolder.GetUpperBound(0) Step 2
                'get, FF-Path
                Try
                    sFFPath = FFPath()
                    ' The closing delimiter is part of the search text, so "%fixfoto%" cannot
                    ' match the start of "%fixfotodata%". The order of these two replacements does
                    ' not matter. Both use vbTextCompare and are skipped when the registry gives
                    ' no path.
                    If Not String.IsNullOrEmpty(sFFPath) Then sValue = Replace(sValue, mv_aPlaceHolder(iCounter) & "fixfoto" & mv_aPlaceHolder(iCounter + 1), sFFPath, , , vbTextCompare)
                Catch
                End Try
                'get, FF-DataPath
                Try
                    sFFDataPath = FFDataPath()
                    If Not String.IsNullOrEmpty(sFFDataPath) Then sValue = Replace(sValue, mv_aPlaceHolder(iCounter) & "fixfotodata" & mv_aPlaceHolder(iCounter + 1), sFFDataPath, , , vbTextCompare)
                Catch
                End Try
                iPos = 1
                iCheck = 0
                Do
                    iStart = InStr(iPos, sValue, mv_aPlaceHolder(iCounter), vbBinaryCompare)   'Search for first placeholder
                    If iStart <= 0 Then Exit Do
                    iEnd = InStr(iStart + 1, sValue, mv_aPlaceHolder(iCounter + 1), vbBinaryCompare) 'Search for end placeholder
                    ' A missing closing delimiter is appended and the rest of the text is taken as
                    ' the name. Example: "x{temp" becomes "x{temp}" and is then resolved, so an
                    ' unclosed opener cannot make the loop run forever.
                    If iEnd = 0 Then            'Do not found end placeholder
                        iEnd = Len(sValue) + 1        'Take all of following characters => avoid endless loop
                        sValue = sValue & mv_aPlaceHolder(iCounter + 1)
                    End If
                    ' This snapshot lets the check after the lookup tell whether anything was
                    ' replaced, and so where the next search must start.
                    sPrev = sValue
                    ' InStr positions start at 1. Example: in "x{temp}y", iStart is 2 and iEnd is
                    ' 7, so Mid takes 4 characters from position 3: "temp".
                    sPlatzhalter = Mid(sValue, iStart + 1, iEnd - iStart - 1)
                    ' GetSpecialFolderPath lowercases the name, so "{MyDocuments}" works. Replace
                    ' with vbTextCompare then swaps every occurrence in any casing at once.
                    sPfad = GetSpecialFolderPath(sPlatzhalter)
                    If Not String.IsNullOrEmpty(sPfad) Then
                        sValue = Replace(sValue, mv_aPlaceHolder(iCounter) & sPlatzhalter & mv_aPlaceHolder(iCounter + 1), sPfad, , , vbTextCompare)
                    Else
                        Select Case LCase(sPlatzhalter)
                            ' The number-like names are only further spellings the code maps to
                            ' fixed targets: "11" to the system directory, "10" to the SystemRoot
                            ' folder, and "18" to its HELP subfolder.
                            Case "systemdir", "11"
                                sValue = Replace(sValue, mv_aPlaceHolder(iCounter) & sPlatzhalter & mv_aPlaceHolder(iCounter + 1), Environment.SystemDirectory, , , vbTextCompare)
                            Case "windir", "10", "systemroot"
                                sValue = Replace(sValue, mv_aPlaceHolder(iCounter) & sPlatzhalter & mv_aPlaceHolder(iCounter + 1), Environment.ExpandEnvironmentVariables("%SystemRoot%"), , , vbTextCompare)
                            Case "userprofile"
                                sValue = Replace(sValue, mv_aPlaceHolder(iCounter) & sPlatzhalter & mv_aPlaceHolder(iCounter + 1), Environment.ExpandEnvironmentVariables("%USERPROFILE%"), , , vbTextCompare)
                            Case "programdata"
                                sValue = Replace(sValue, mv_aPlaceHolder(iCounter) & sPlatzhalter & mv_aPlaceHolder(iCounter + 1), Environment.ExpandEnvironmentVariables("%ProgramData%"), , , vbTextCompare)
                            Case "public"
                                sValue = Replace(sValue, mv_aPlaceHolder(iCounter) & sPlatzhalter & mv_aPlaceHolder(iCounter + 1), Environment.ExpandEnvironmentVariables("%PUBLIC%"), , , vbTextCompare)
                            Case "progdir"
                                sValue = Replace(sValue, mv_aPlaceHolder(iCounter) & sPlatzhalter & mv_aPlaceHolder(iCounter + 1), System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles), , , vbTextCompare)
                            Case "17"
                                ' These two names come from registry values under CurrentVersion.
                                ' An empty value logs ErrorPlaceholderCantDetermined and leaves
                                ' the placeholder in the text.
                                sRegPath = RegRead("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion", "DevicePath", "")
                                If sRegPath.Length > 0 Then
                                    sValue = Replace(sValue, mv_aPlaceHolder(iCounter) & sPlatzhalter & mv_aPlaceHolder(iCounter + 1), sRegPath, , , vbTextCompare)
                                Else
                                    [Error].Raise(-2147221490, _Resources(13) & " " & _Resources(14), cn, sPlatzhalter)
                                End If
                            Case "18"
                                sValue = Replace(sValue, mv_aPlaceHolder(iCounter) & sPlatzhalter & mv_aPlaceHolder(iCounter + 1), Environment.ExpandEnvironmentVariables("%SystemRoot%") & "\HELP", , , vbTextCompare)
                            Case "28730"
                                sRegPath = RegRead("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\", "CommonFilesDir", "")
                                If sRegPath.Length > 0 Then
                                    sValue = Replace(sValue, mv_aPlaceHolder(iCounter) & sPlatzhalter & mv_aPlaceHolder(iCounter + 1), sRegPath, , , vbTextCompare)
                                Else
                                    [Error].Raise(-2147221490, _Resources(13) & " " & _Resources(14), cn, sPlatzhalter)
                                End If
                            Case Else 'Suche in INI
                                Dim oString As Section
                                ' A name not known to the code is looked up in a section named
                                ' Strings. For types other than Standard, surrounding double
                                ' quotes are trimmed from the value. A name missing from [Strings]
                                ' stays in the text. Without a [Strings] section the error ends
                                ' scanning for this pair only, and the next pair is still
                                ' processed.
                                If SectionExists("Strings") Then
                                    oString = Item("Strings", True)
                                    If oString.KeyExists(sPlatzhalter) Then
                                        Dim sTemp As String = (CType(oString.Key(sPlatzhalter), Key))._Value

                                        If mv_lType > Typ.Standard AndAlso sTemp.Contains(""""c) Then
                                            sTemp = sTemp.Trim(""""c)
                                        End If
                                        sValue = Replace(sValue, mv_aPlaceHolder(iCounter) & sPlatzhalter & mv_aPlaceHolder(iCounter + 1), sTemp, , , vbTextCompare)
                                    End If
                                Else
                                    [Error].Raise(-2147221490, _Resources(15) + " " + _Resources(12), cn, sPlatzhalter)
                                    Exit Do
                                End If
                        End Select
                    End If
                    ' A placeholder that resolves to nothing (for example a name missing from
                    ' [Strings]) stays in the text, and the next pass searches behind it. This
                    ' counter ends the loop after 21 passes per placeholder pair.
                    If sValue = sPrev Then iPos = iEnd + 1 Else iPos = iStart
                    If iCheck = 20 Then Exit Do
                    iCheck += 1
                Loop Until iStart = 0
            Next iCounter
            Return sValue
        End Function

        ''' <summary>
        ''' Platzhalter-Zeichen
        ''' </summary>
        ''' <remarks></remarks>
        Public Property Placeholder() As String
            Get
                ' Returns the delimiters as one string; the Standard type gives "{}%%".
                If mv_aPlaceHolder.Length > 0 Then
                    Return String.Join("", mv_aPlaceHolder)
                Else
                    Return ""
                End If
            End Get
            Set(ByVal sValue As String)
                Dim lIndex As Integer

                ' Each character becomes one delimiter, taken in consecutive open and close pairs.
                ' An odd length repeats the last character. Example: "<>$" becomes "<>$$", which
                ' gives the pairs "<>" and "$$". An empty value is ignored, and the next INIType
                ' assignment overwrites the setting.
                If Not String.IsNullOrEmpty(sValue) Then
                    If Len(sValue) Mod 2 = 1 Then sValue = sValue & Right(sValue, 1)
                    ReDim mv_aPlaceHolder(sValue.Length - 1)

                    For lIndex = 0 To mv_aPlaceHolder.GetUpperBound(0)
                        mv_aPlaceHolder(lIndex) = sValue.Substring(lIndex, 1)
                    Next
                End If
            End Set
        End Property

        ''' <summary>
        ''' Nur lesen
        ''' </summary>
        ''' <remarks></remarks>
        Public Property [ReadOnly]() As Boolean
            Get
                Return mv_bReadOnly
            End Get
            Set(ByVal bWert As Boolean)
                ' Of the members here, SectionAdd, SectionAddIfNotExist, SectionInsert,
                ' SectionMove and SectionImport refuse to work while this is set, and the FileName
                ' setter skips its write-mode check. SectionDelete, SectionRename, SectionSort and
                ' the key accessors do not check it.
                mv_bReadOnly = bWert
            End Set
        End Property

        ''' <summary>
        ''' Sichern des internen Speichers in String zurückgeben
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> Public Overridable Function SaveToMemory() As String
            ' Every part is written with a leading CR LF, and the first two characters are removed
            ' at the end. Example: an unnamed section with ";c" and section S with "a=1" gives
            ' ";c" CR LF "[S]" CR LF "a=1". LoadFromMemory turns this back into the same sections.
            Dim aSections As New StringBuilder()

            For lSection As Integer = 0 To _aSections.Count - 1
                Dim oSection As Section = _aSections(lSection)

                If Not String.IsNullOrEmpty(oSection.Name) Then
                    aSections.Append(vbNewLine)
                    aSections.Append("[" & oSection.Name & "]")
                End If

                For lKey As Integer = 0 To oSection.Count() - 1
                    aSections.Append(vbNewLine & JoinLine(oSection.Key(lKey)))
                Next
                ' Writing a section to text counts as saving it, so each section's change flag is
                ' cleared here. The file's own mv_bDirty is left alone.
                oSection.IsChanged = False
                oSection = Nothing
            Next
            If aSections.Length >= 2 Then aSections.Remove(0, 2)
            Return aSections.ToString
        End Function

        ''' <summary>
        ''' Speicherinhalt codiert als Stream zurückgeben
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Function SaveToStream() As MemoryStream
            ' Encodes the text with the current mv_CodeType. On failure it logs ErrorWhileCoding
            ' and returns an empty stream, and the change flags stay set. On success the flags are
            ' cleared, and the stream wraps the bytes read-only, positioned at 0.
            Const cn = "FileBase.SaveToStream"
            Dim oRawData() As Byte

            Try
                oRawData = Encode(SaveToMemory(), mv_CodeType)
            Catch ex As Exception
                [Error].Raise(-2147221496, _Resources(16) & ex.Message, cn, mv_sFile)
                Return New MemoryStream()
            End Try
            IsChanged = False
            Return New MemoryStream(oRawData, False)
        End Function

        ''' <summary>
        ''' File save under a different name
        ''' </summary>
        ''' <param name="sFile">Neuer Name der Datei</param>
        ''' <remarks></remarks>
        Public Overridable Function SaveAs(ByVal sFile As String) As Boolean
            ' Switches to the new name and forces the dirty flag, so Save(False) writes even an
            ' unchanged file. The old name and flag are restored only if an exception escapes. If
            ' Save returns False, the new name stays in place.
            Dim sFileTemp As String
            Dim bIsChangedTemp As Boolean
            Dim bResultTemp As Boolean

            sFileTemp = mv_sFile
            bIsChangedTemp = IsChanged
            Try
                mv_sFile = sFile
                Try
                    mv_bDirty = True
                    bResultTemp = Save(False)
                    Return bResultTemp
                Finally
                End Try
            Catch ex As Exception
                mv_sFile = sFileTemp
                mv_bDirty = bIsChangedTemp
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Ändern der momentanen Bereichs
        ''' </summary>
        ''' <value>Name des Bereiches</value>
        ''' <returns>Aktuellen Bereich auslesen</returns>
        ''' <remarks></remarks>
        Public Property Section() As String
            Get
                ' Returns "" both for the unnamed leading section and when nothing is active; only
                ' the second case logs an error. SectionIndex tells the two apart (0 versus -1).
                If _ActiveSection Is Nothing Then
                    [Error].Raise(-2147221497, _Resources(2), "FileBase.Section", "")
                    OnSectionNotFound(New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.SearchSection))
                    Return ""
                Else
                    Return _ActiveSection.Name
                End If
            End Get
            Set(ByVal sValue As String)
                Dim oSection As Section
                Dim oFind As New Section.Find(sValue)

                oSection = _aSections.Find(AddressOf oFind.ByName)
                oFind = Nothing
                ' The lookup result is assigned even when it is Nothing. A name that does not
                ' exist therefore leaves no section active, and later key access reports "no
                ' section selected".
                _ActiveSection = oSection
                If oSection Is Nothing Then
                    OnSectionNotFound(New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.SearchSection, sValue))
                    [Error].Raise(-2147221492, _Resources(10), "FileBase.Section", sValue)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Zugriff über Index
        ''' </summary>
        ''' <value>Index des Bereiches</value>
        ''' <returns>Aktuellen Bereichsindex</returns>
        ''' <remarks></remarks>
        Public Property SectionIndex() As Integer
            Get
                ' Returns -1 when no section is active. Index 0 is the unnamed leading section
                ' after a load.
                If _ActiveSection Is Nothing Then Return -1
                Return _aSections.IndexOf(_ActiveSection)
            End Get
            Set(ByVal lValuIe As Integer)
                Const cn = "FileBase.Section"
                ' Negative indices and indices at or above Count log their own error and leave the
                ' active section unchanged.
                If lValuIe < 0 Then
                    [Error].Raise(-2147221492, _Resources(19), cn, lValuIe.ToString)
                Else
                    If lValuIe >= _aSections.Count Then
                        [Error].Raise(-2147221492, _Resources(20), cn, lValuIe.ToString)
                    Else
                        _ActiveSection = _aSections(lValuIe)
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Bereich hinzufügen
        ''' </summary>
        ''' <param name="sSection">Name des Bereichs</param>
        ''' <returns>True, wenn Bereich erfolgreich angelegt wurde.</returns>
        ''' <remarks></remarks>
        Public Function SectionAdd(ByVal sSection As String, Optional ByVal bSetSection As Boolean = True) As Boolean
            Dim oSektion As Section
            Dim bNotAlreadyExists As Boolean = True

            If mv_bReadOnly Then Return False

            If String.IsNullOrEmpty(sSection) Then
                [Error].Raise(-2147221489, _Resources(21), "FileBase.SectionAdd", "")
                Return False
            End If
            ' Standard and Windows files never get a duplicate name. For the remaining type, and
            ' for any unknown type value, bNotAlreadyExists stays True and a second section with
            ' the same name is added.
            If SectionExists(sSection) Then
                Select Case mv_lType
                    Case Typ.FixFoto
                        bNotAlreadyExists = True
                    Case Typ.Standard, Typ.Windows
                        bNotAlreadyExists = False
                    Case Else
                End Select
            End If
            If bNotAlreadyExists Then
                oSektion = New Section([Error], Me)
                oSektion.INIType = mv_lType
                oSektion.Name = sSection
                _aSections.Add(oSektion)
                If bSetSection Then _ActiveSection = oSektion
                OnModified(New INIEventArgs(oSektion, INIEventArgs.EventAction.Create))
                Return True
            Else
                ' An existing section is selected but the function returns False. False therefore
                ' means "not created", not an error, and nothing is logged.
                If bSetSection Then Section = sSection
                Return False
            End If
        End Function

        ''' <summary>
        ''' Bereich hinzufügen, wenn er noch nicht existiert
        ''' </summary>
        ''' <param name="sSection"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function SectionAddIfNotExist(ByVal sSection As String, Optional ByVal bSetSection As Boolean = True) As Boolean
            ' Like SectionAdd, except a duplicate is never created for any file type. An existing
            ' section is only selected.
            Dim oSektion As Section
            Dim bNotAlreadyExists As Boolean = True

            If mv_bReadOnly Then Return False

            If String.IsNullOrEmpty(sSection) Then
                [Error].Raise(-2147221489, _Resources(21), "FileBase.SectionAddIfNotExist", "")
                Return False
            End If
            If SectionExists(sSection) Then
                If bSetSection Then Section = sSection
                Return False
            End If
            oSektion = New Section([Error], Me)
            oSektion.INIType = mv_lType
            oSektion.Name = sSection
            _aSections.Add(oSektion)
            If bSetSection Then _ActiveSection = oSektion
            OnModified(New INIEventArgs(oSektion, INIEventArgs.EventAction.Create))
            Return True
        End Function

        ''' <summary>
        ''' Bereich einfügen
        ''' </summary>
        ''' <param name="lIndex">Index unter dem Bereich eingefügt werden soll.</param>
        ''' <param name="sSection">Name des Bereichs</param>
        ''' <param name="bAlternateMove">Alternative Verschiebemethode</param>
        ''' <returns>True, wenn Bereich erfolgreich angelegt wurde.</returns>
        ''' <remarks></remarks>
        Public Overridable Function SectionInsert(ByVal lIndex As Integer, ByVal sSection As String, Optional ByVal bAlternateMove As Boolean = False) As Boolean
            Const cn = "FileBase.SectionInsert"
            Dim oSektion As Section, lAlt As Integer
            Dim bNotAlreadyExists As Boolean = True

            If mv_bReadOnly Then Return False

            If String.IsNullOrEmpty(sSection) Then
                [Error].Raise(-2147221489, _Resources(21), cn, lIndex.ToString)
                Return False
            End If
            ' A negative index appends. Index 0 is refused, since it belongs to the unnamed
            ' leading block. Indices above Count are refused. Count itself appends.
            Select Case lIndex
                Case Is < 0
                    lIndex = _aSections.Count 'Ans Ende positionieren
                Case 0
                    [Error].Raise(-2147221489, _Resources(22), cn, lIndex.ToString + ", " & sSection)
                    Return False
                Case Is > _aSections.Count
                    [Error].Raise(-2147221489, _Resources(20), cn, lIndex.ToString + ", " & sSection)
                    Return False
            End Select

            If SectionExists(sSection) Then
                Select Case mv_lType
                    Case Typ.FixFoto
                        bNotAlreadyExists = True
                    Case Typ.Standard, Typ.Windows
                        bNotAlreadyExists = False
                    Case Else
                End Select
            End If
            If bNotAlreadyExists Then
                oSektion = New Section([Error], Me)
                oSektion.INIType = mv_lType
                oSektion.Name = sSection
                _aSections.Insert(lIndex, oSektion)
                OnModified(New INIEventArgs(oSektion, INIEventArgs.EventAction.Add))
                Return True
            Else
                ' An existing section is moved to the requested position instead of being inserted
                ' again. Example: in ["", A, B, C], SectionInsert(1, "C") removes C at 3 and
                ' inserts it at 1, giving ["", C, A, B]. Unlike SectionAdd, the active section is
                ' never changed.
                oSektion = Item(sSection, True)
                If oSektion Is Nothing Then Return False

                lAlt = _aSections.IndexOf(oSektion)
                If lAlt = lIndex Then Return True
                _aSections.Remove(oSektion)
                ' After the removal the list is one shorter, so an index equal to the old Count is
                ' now past the end and Add is used. Example: moving A in ["", A, B, C] to 4 ends
                ' as ["", B, C, A].
                If lIndex > _aSections.Count Then
                    _aSections.Add(oSektion)
                Else
                    _aSections.Insert(lIndex, oSektion)
                End If
                OnModified(New INIEventArgs(oSektion, INIEventArgs.EventAction.Move))
                Return True
            End If
        End Function

        ''' <summary>
        ''' Move an existing section from one position to another.
        ''' </summary>
        ''' <param name="lIndex">New index for the move section.</param>
        ''' <param name="sSection">Name of the section to be move.</param>
        ''' <returns>True on ok.</returns>
        ''' <remarks></remarks>
        Public Overridable Function SectionMove(ByVal lIndex As Integer, ByVal sSection As String) As Boolean
            Dim oSektion As Section, lAlt As Integer

            If mv_bReadOnly Then Return False

            If String.IsNullOrEmpty(sSection) Then Return False
            'Referenz auf Bereich auslesen
            oSektion = Item(sSection, True)
            If oSektion Is Nothing Then Return False

            ' The same index rules as SectionInsert, except that index 0 is accepted, so a section
            ' can be placed before the unnamed block.
            Select Case lIndex
                Case Is < 0
                    lIndex = _aSections.Count 'Ans Ende positionieren
                Case Is > _aSections.Count
                    [Error].Raise(-2147221489, _Resources(20), "FileBase.SectionMove", lIndex.ToString + ", " & sSection)
                    Return False
            End Select

            lAlt = _aSections.IndexOf(oSektion)
            ' A move to the current position returns True without raising Modified.
            If lAlt = lIndex Then Return True

            'Move section
            _aSections.Remove(oSektion)
            If lIndex > _aSections.Count Then
                _aSections.Add(oSektion)
            Else
                _aSections.Insert(lIndex, oSektion)
            End If
            OnModified(New INIEventArgs(oSektion, INIEventArgs.EventAction.Move))
            Return True
        End Function

        ''' <summary>
        ''' Move an existing section from one position to another.
        ''' </summary>
        ''' <param name="lIndex">New index for the move section.</param>
        ''' <param name="oSection">Section to be move.</param>
        ''' <returns>True on ok.</returns>
        ''' <remarks></remarks>
        Public Overridable Function SectionMove(ByVal lIndex As Integer, ByVal oSection As Section) As Boolean
            Const cn = "FileBase.SectionMove"
            Dim lAlt As Integer

            If mv_bReadOnly Then Return False
            ' Identifies the section by reference instead of by name, so a duplicate-named section
            ' in a file of the duplicate-allowing type can be moved exactly.
            If oSection Is Nothing Then Return False

            '1. Check, whether section actual exist 
            lAlt = _aSections.IndexOf(oSection)
            If lAlt = -1 Then
                'Bereich nicht vorhanden
                [Error].Raise(-2147221492, _Resources(10), cn, lIndex.ToString + ", " & oSection.Name)
                Return False
            End If

            '2. Check valued range 
            Select Case lIndex
                Case Is < 0
                    lIndex = _aSections.Count 'Ans Ende positionieren
                Case Is > _aSections.Count
                    'Bereichsindex außerhalb zulässigem Bereich! 
                    [Error].Raise(-2147221489, _Resources(20), cn, lIndex.ToString + ", " & oSection.Name)
                    Return False
            End Select

            '3. Is new-move position equal to old position => no changes.
            If lAlt = lIndex Then Return True

            '4. Ok, we have a valid condition for moving
            _aSections.Remove(oSection)
            If lIndex > _aSections.Count Then
                _aSections.Add(oSection)
            Else
                _aSections.Insert(lIndex, oSection)
            End If
            OnModified(New INIEventArgs(oSection, INIEventArgs.EventAction.Move))
            Return True
        End Function

        Public Overridable Sub SectionSort()
            Dim oComparer As New SectionComparer()
            ' Sorts every section with SectionComparer, including the unnamed leading block, which
            ' may then leave position 0. List.Sort is not stable, so sections that compare equal,
            ' such as duplicates, may swap places.
            _aSections.Sort(oComparer)
            OnModified(New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.Sort))
        End Sub

        Public Overridable Sub SectionSort(ByVal lStartIndex As Integer, Optional ByVal lEndIndex As Integer = -1)
            If _aSections.Count = 0 Then Exit Sub
            If lStartIndex >= _aSections.Count Then Exit Sub
            ' Bounds are clamped: a negative start becomes 0, and a negative or too large end
            ' becomes the last index. A start at or beyond Count does nothing. Example: with 5
            ' sections, SectionSort(1) sorts indices 1 to 4 and keeps the unnamed block at 0.
            ' SectionSort(3, 1) gives a count of -1 and does nothing.
            If lStartIndex < 0 Then lStartIndex = 0
            If lEndIndex < 0 OrElse lEndIndex >= _aSections.Count Then lEndIndex = _aSections.Count - 1

            Dim lCountSort As Integer = lEndIndex - lStartIndex + 1
            If lCountSort <= 0 Then Exit Sub

            Dim oComparer As New SectionComparer()
            _aSections.Sort(lStartIndex, lCountSort, oComparer)
            OnModified(New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.Sort))
        End Sub

        ''' <summary>
        ''' Bereich löschen
        ''' </summary>
        ''' <param name="sSection">Name des Bereichs</param>
        ''' <returns>Ergebnisstatus</returns>
        ''' <remarks></remarks>
        Public Function SectionDelete(ByVal sSection As String) As Boolean
            Dim oSection As Section

            Dim oFind As New Section.Find(sSection)
            ' Removes only the first section with that name. A missing name returns False without
            ' logging an error.
            oSection = _aSections.Find(AddressOf oFind.ByName)
            oFind = Nothing
            If oSection IsNot Nothing Then
                ' If the deleted section was active, nothing is active afterwards, so key access
                ' raises "no section selected" until another section is chosen.
                If oSection Is _ActiveSection Then _ActiveSection = Nothing
                _aSections.Remove(oSection)
                OnModified(New INIEventArgs(oSection, INIEventArgs.EventAction.Remove))
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Bereich löschen
        ''' </summary>
        ''' <param name="oSection">Referenz auf den Bereich, der gelöscht werden soll</param>
        ''' <returns>Ergebnisstatus</returns>
        ''' <remarks></remarks>
        Public Function SectionDelete(ByVal oSection As Section) As Boolean
            If oSection IsNot Nothing Then
                If oSection Is _ActiveSection Then _ActiveSection = Nothing
                ' The result does not depend on whether the section was in the list: any
                ' non-Nothing argument returns True and raises Modified.
                _aSections.Remove(oSection)
                OnModified(New INIEventArgs(oSection, INIEventArgs.EventAction.Remove))
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Bereich löschen
        ''' </summary>
        ''' <param name="lSection">Index des Bereichs, der gelöscht werden soll</param>
        ''' <returns>Ergebnisstatus</returns>
        ''' <remarks></remarks>
        Public Function SectionDelete(ByVal lSection As Integer) As Boolean
            Dim oSection As Section

            ' Out-of-range indices return False without logging an error, unlike Item(Integer).
            If lSection < 0 Or lSection >= _aSections.Count Then
                Return False
            Else
                oSection = _aSections(lSection)
                If oSection Is _ActiveSection Then _ActiveSection = Nothing
                _aSections.RemoveAt(lSection)
                OnModified(New INIEventArgs(oSection, INIEventArgs.EventAction.Remove))
                Return True
            End If
        End Function

        ''' <summary>
        ''' Vorhandensein eines Bereichs feststellen
        ''' </summary>
        ''' <param name="sSection">Name des Bereichs</param>
        ''' <returns>True, wenn Bereich existiert</returns>
        ''' <remarks></remarks>
        Public Function SectionExists(ByVal sSection As String) As Boolean
            If sSection Is Nothing Then Return False
            ' An empty name counts as present, standing for the unnamed leading section. Nothing
            ' counts as absent.
            If sSection.Length = 0 Then Return True
            Dim oFind As New Section.Find(sSection)
            Try
                Return _aSections.FindIndex(AddressOf oFind.ByName) > -1
            Finally
                oFind = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Vorhandensein eines bestimmten Bereichs überprüfen
        ''' </summary>
        ''' <param name="oSection">Bereich, nach dem gesucht wird</param>
        ''' <returns>True, wenn Bereich existiert</returns>
        ''' <remarks></remarks>
        Public Function SectionExists(ByVal oSection As Section) As Boolean
            If oSection Is Nothing Then Return False
            ' Compares by reference, so a clone with the same name and content is not found.
            Return _aSections.Contains(oSection)
        End Function

        ''' <summary>
        ''' Vorhandensein eines Bereichs feststellen
        ''' </summary>
        ''' <param name="lSection">Index des Bereichs</param>
        ''' <returns>True, wenn Bereich existiert</returns>
        ''' <remarks></remarks>
        Public Function SectionExists(ByVal lSection As Integer) As Boolean
            ' True for any index from 0 to Count-1.
            If lSection > -1 AndAlso lSection < _aSections.Count Then Return True
            Return False
        End Function

        ''' <summary>
        ''' Bereich umbenennen
        ''' </summary>
        ''' <param name="sSection">Name des Bereichs</param>
        ''' <param name="sNewName">Neuer Name</param>
        ''' <returns>True on Ok or False</returns>
        ''' <remarks></remarks>
        Public Function SectionRename(ByVal sSection As String, ByVal sNewName As String) As Boolean
            Dim oSektion As Section

            ' The lookup logs "section not found" when the name is missing. No check is made here
            ' for an existing section that already uses sNewName.
            oSektion = Item(sSection)
            If oSektion Is Nothing Then
                Return False
            Else
                oSektion.Name = sNewName
                oSektion = Nothing
                Return True
            End If
        End Function

        ''' <summary>
        ''' Bereich umbenennen
        ''' </summary>
        ''' <param name="lSection">Index des Bereichs</param>
        ''' <param name="sNewName">Neuer Name</param>
        ''' <returns>True on Ok or False</returns>
        ''' <remarks></remarks>
        Public Function SectionRename(ByVal lSection As Integer, ByVal sNewName As String) As Boolean
            Dim oSektion As Section

            ' An invalid index is logged by Item(Integer), which also raises SectionNotFound,
            ' before False is returned.
            oSektion = Item(lSection)
            If oSektion Is Nothing Then
                Return False
            Else
                oSektion.Name = sNewName
                oSektion = Nothing
                Return True
            End If
        End Function

        ''' <summary>
        ''' Bereich importieren
        ''' </summary>
        ''' <param name="oSection">Section object</param>
        ''' <param name="sSectionName">Section name</param>
        ''' <returns>True Successful, False not set</returns>
        ''' <remarks></remarks>
        Public Function SectionImport(ByVal oSection As Section, Optional ByVal sSectionName As String = Nothing) As Boolean
            Dim oNewSektion As Section
            Dim bNotAlreadyExists As Boolean = True

            If mv_bReadOnly Then Return False
            If oSection Is Nothing Then Return False

            ' The section is cloned, so the source stays with its owner and the file holds its own
            ' copy. The target name defaults to the source's name. The duplicate rules are those
            ' of SectionAdd, and the active section is not changed.
            If sSectionName Is Nothing Then sSectionName = oSection.Name
            If String.IsNullOrEmpty(sSectionName) Then
                [Error].Raise(-2147221489, _Resources(21), "FileBase.SectionImport", "")
                Return False
            End If
            If SectionExists(sSectionName) Then
                Select Case mv_lType
                    Case Typ.FixFoto
                        bNotAlreadyExists = True
                    Case Typ.Standard, Typ.Windows
                        bNotAlreadyExists = False
                    Case Else
                End Select
            End If
            If bNotAlreadyExists Then
                oNewSektion = CType(oSection.Clone(), Section)
                oNewSektion.Name = sSectionName
                _aSections.Add(oNewSektion)
                ' The clone's parent is set only after it joins the list, so its later changes
                ' report to this file.
                oNewSektion.Parent = Me
                OnModified(New INIEventArgs(oNewSektion, INIEventArgs.EventAction.Add))
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Array from all sections names in INI 
        ''' </summary>
        ''' <param name="bType">Type of Array</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Sections(Optional ByVal bType As VariantType = VariantType.Array Or VariantType.String) As System.Array
            Dim aSections As String()
            Dim lSection As Integer

            ' The default Array Or String returns section names in list order. Any other value
            ' returns the Section objects. ToArray builds a new array, so reordering the result
            ' leaves the file unchanged.
            Select Case bType
                Case VariantType.Array Or VariantType.String
                    ReDim aSections(_aSections.Count - 1)
                    For lSection = 0 To aSections.GetUpperBound(0)
                        aSections(lSection) = _aSections(lSection).Name
                    Next
                    Return aSections
                Case Else
                    Return _aSections.ToArray()
            End Select
        End Function

        Public Function Sections(ByVal oType As Type) As System.Array
            Dim aResult As String()
            Dim lIndex As Integer

            ' The same choice as the VariantType overload, keyed by a Type: String() gives names,
            ' and any other Type gives the Section objects.
            Select Case oType
                Case GetType(String())
                    ReDim aResult(_aSections.Count - 1)
                    For lIndex = 0 To aResult.GetUpperBound(0)
                        aResult(lIndex) = _aSections(lIndex).Name
                    Next
                    Return aResult
                Case Else
                    Return CType(_aSections.ToArray(), System.Array)
            End Select
        End Function


#End Region

        ''' <summary>
        ''' Alle Werte des Bereichs auslesen
        ''' </summary>
        ''' <returns>Array mit Werten</returns>
        ''' <remarks></remarks>
        Public Function Values() As String()
            If _ActiveSection IsNot Nothing Then
                ' Unlike Keys, this returns an empty array rather than Nothing when no section is
                ' active.
                Return _ActiveSection.Values
            Else
                [Error].Raise(-2147221497, _Resources(2), "FileBase.Values", "")
                Return New String() {}
            End If
        End Function

        ''' <summary>
        ''' Liefert die Version der Klasse zurück.
        ''' </summary>
        ''' <returns>String</returns>
        ''' <remarks></remarks>
        Public Overridable Function Version() As String
            ' About shows this number, and derived classes override it with their own.
            Return "7.01"
        End Function

#Region " Shared Functions "

        ''' <summary>
        ''' TestSectionName checks each of these characters separately, and the invalid-name message
        ''' lists them. A name containing "]" could not survive a reload, because LoadFromMemory
        ''' ends the name at the first "]".
        ''' </summary>
        Public Shared ReadOnly SectionNameInvalidLiterals As String = "[]=;"

        ''' <summary>
        ''' Bereichsname validieren
        ''' </summary>
        ''' <param name="sBereich">Zu prüfender Bereichsname</param>
        ''' <returns>Berreichsname ist gültig</returns>
        ''' <remarks>Zu prüfender Bereichsname</remarks>
        Public Shared Function TestSectionName(ByVal sBereich As String) As Boolean
            ' Nothing or empty gives False. Example: "Main;old" gives False because of the ";".
            If String.IsNullOrEmpty(sBereich) Then Return False
            Dim lIndex As Integer

            For lIndex = 0 To SectionNameInvalidLiterals.Length - 1
                If sBereich.Contains(SectionNameInvalidLiterals.Substring(lIndex, 1)) Then Return False
            Next
            Return True
        End Function
        ''' <summary>
        ''' Liefert die Standardfehlermeldung zurück.
        ''' </summary>
        ''' <param name="sName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function InvalidSectionNameMessage(Optional ByVal sName As String = Nothing) As String
            ' A given name is wrapped in quotes. Without one, the gap left by "{0}" is closed by
            ' the final Replace. Example (English): "The section name  is invalid." becomes "The
            ' section name is invalid."
            If String.IsNullOrEmpty(sName) Then
                sName = ""
            Else
                sName = """" & sName & """"
            End If
            Return String.Format(_Resources(25), sName, SectionNameInvalidLiterals).Replace("  ", " ")
        End Function

#End Region

#End Region

#Region " Private-Functions "

        ''' <summary>
        ''' Teilt die eingelesene Zeile in Schlüssel und Wert auf.
        ''' </summary>
        ''' <param name="sZeile"></param>
        ''' <returns>Key oder Nothing</returns>
        ''' <remarks></remarks>
        Protected Overridable Function SplitLine(ByVal sZeile As String) As Key
            Dim lIndex As Integer, sSchlüssel As String
            Dim oKey As New Key

            ' The Try makes any parsing exception return the key filled so far instead of
            ' throwing. VB Trim removes spaces only; tabs are handled later, around the key name
            ' and the value.
            Try
                sZeile = Trim(sZeile)
                Select Case True
                    Case String.IsNullOrEmpty(sZeile)
                        Exit Try
                    ' A comment line keeps ";" as its name and the rest as its comment. Example:
                    ' "; x" gives Name ";" and Comment " x", which JoinLine writes back as "; x".
                    Case sZeile.StartsWith(";")
                        oKey.Name = ";"
                        oKey.Comment = sZeile.Substring(1)
                        Exit Try
                    ' The name keeps the original four characters, such as "REM ", and JoinLine
                    ' recognizes it case-insensitively.
                    Case sZeile.StartsWith("rem ", StringComparison.OrdinalIgnoreCase)
                        oKey.Name = sZeile.Substring(0, 4)
                        oKey.Comment = sZeile.Substring(4)
                        Exit Try
                    ' A line without "=" becomes a key with no name that holds only a value. Only
                    ' the Standard type separates a trailing comment.
                    Case Not sZeile.Contains("=")
                        Select Case mv_lType
                            Case Typ.Standard
                                oKey._Value = ClearComment(sZeile)
                                'Kommentar abtrennen
                                If sZeile.StartsWith("""") Then
                                    ' The search for ";" starts after the parsed value, plus 2 for
                                    ' a quoted value's own quotes, so a ";" inside the quotes is
                                    ' not taken as a comment. Example: "a;b" ;note gives value a;b
                                    ' (length 3); the search from 5 finds ";" at 6, so the comment
                                    ' is "note".
                                    lIndex = sZeile.IndexOf(";"c, oKey._Value.Length + 2)
                                Else
                                    lIndex = sZeile.IndexOf(";"c, oKey._Value.Length)
                                End If
                                If lIndex > 0 AndAlso lIndex > oKey.Value.Length - 1 Then oKey.Comment = sZeile.Substring(lIndex + 1)
                            Case Else
                                oKey._Value = sZeile
                        End Select
                        Exit Try
                End Select
                'Zeilen auswerten nach Bereich = Key
                lIndex = sZeile.IndexOf("=")
                ' The name is the text before the first "=", with spaces and tabs trimmed. If that
                ' text contains a quote or a comma, the line is not treated as name=value: the
                ' whole trimmed line is parsed as a nameless value.
                sSchlüssel = sZeile.Substring(0, lIndex).Trim(" "c, Chr(&H9))
                If sSchlüssel.Contains(""""c) OrElse sSchlüssel.Contains(",") Then
                    sZeile = sZeile.Trim(" "c, Chr(&H9))
                Else
                    oKey.Name = sSchlüssel

                    sZeile = sZeile.Substring(lIndex + 1).Trim(" "c, Chr(&H9))
                End If

                Select Case mv_lType
                    Case Typ.Standard
                        ' Example: "  Path = C:\x ;dir" gives name "Path" and the rest "C:\x
                        ' ;dir". ClearComment cuts this to "C:\x" (length 4); IndexOf from 4 finds
                        ' ";" at 5, so the comment is "dir".
                        oKey._Value = ClearComment(sZeile)
                        'Kommentar abtrennen
                        If sZeile.StartsWith("""") Then
                            lIndex = sZeile.IndexOf(";"c, oKey._Value.Length + 2)
                        Else
                            lIndex = sZeile.IndexOf(";"c, oKey._Value.Length)
                        End If
                        If lIndex > 0 AndAlso lIndex > oKey.Value.Length - 1 Then oKey.Comment = sZeile.Substring(lIndex + 1)
                    Case Else
                        ' For the other types the whole text after "=" is the value, including any
                        ' ";", and no comment is split off.
                        oKey._Value = sZeile
                End Select
            Catch ex As Exception
            End Try
            Return oKey
        End Function

        ''' <summary>
        ''' Einen Key als Text zurückgeben.
        ''' </summary>
        ''' <param name="oKey"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overridable Function JoinLine(ByVal oKey As Key) As String
            Dim bIsString As Boolean
            Dim oZeile As New System.Text.StringBuilder()

            bIsString = False
            Select Case True
                Case String.IsNullOrEmpty(oKey.Name)
                    'Unformatierter Key ohne Namen
                    oZeile.Append(oKey._Value)
                    If mv_lType = Typ.Standard Then
                        If oZeile.ToString().Contains(";") Then
                            oZeile.Replace("""", """""")
                            oZeile.Insert(0, """")
                            oZeile.Append("""")
                        End If
                        If Not String.IsNullOrEmpty(oKey.Comment) Then
                            If oZeile.Length < mv_lCommentTabulator - 1 Then oZeile.Append(Space(mv_lCommentTabulator - oZeile.Length - 1))
                            oZeile.Append(" ;" & oKey.Comment)
                        End If
                    End If
                    'zuerst testen ob es mit ; beginnt oder bei rem 
                Case oKey.Name.Equals(";"), oKey.Name.Equals("rem ", StringComparison.OrdinalIgnoreCase)
                    ' Name and comment together rebuild the original comment line, since SplitLine
                    ' kept the marker as the name and the remaining text as the comment.
                    oZeile.Append(oKey.Name & oKey.Comment)
                Case Else
                    'Standard-Datentyp
                    Select Case mv_lType
                        Case Typ.Standard
                            oZeile.Append(oKey._Value)
                            If oZeile.Length > 0 Then
                                With oZeile.ToString()
                                    ' Values with ";", quotes, or a leading or trailing space are
                                    ' quoted. Otherwise SplitLine would read part of them as a
                                    ' comment or trim the spaces away. Example: the value  a"b
                                    ' (with a leading space) is written as Key=" a""b".
                                    If .Contains(";") OrElse .Contains("""") OrElse _
                                       .StartsWith(" ") OrElse .EndsWith(" ") Then bIsString = True
                                End With
                            End If
                            If bIsString Then
                                oZeile.Replace("""", """""") 'Jedes Anführungszeichen verdoppeln, deshalb kein Fehler auf Anzahl prüfen.
                                oZeile.Insert(0, """")
                                oZeile.Append("""")
                            End If
                            oZeile.Insert(0, oKey.Name & "=")
                            If Not String.IsNullOrEmpty(oKey.Comment) Then
                                If oZeile.Length < mv_lCommentTabulator - 1 Then oZeile.Append(Space(mv_lCommentTabulator - oZeile.Length - 1))
                                oZeile.Append(" ;" & oKey.Comment)
                            End If
                        Case Else
                            ' Types other than Standard write Name=Value unchanged and drop any
                            ' comment, matching how SplitLine reads them.
                            oZeile.Append(oKey.Name & "=" & oKey._Value)
                    End Select
            End Select
            Return oZeile.ToString()
        End Function

        ''' <summary>
        ''' Entfernt alle Kommentare aus dem Text
        ''' </summary>
        ''' <param name="sString"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overridable Function ClearComment(ByVal sString As String) As String
            ' Quoted text is unquoted by BasicStr. Otherwise the text is cut at the first ";" and
            ' trailing spaces and tabs are removed. Leading whitespace has already been trimmed by
            ' SplitLine.
            Select Case True
                Case sString.StartsWith("""") 'Standard-Datentyp = String
                    Return BasicStr(sString)
                Case sString.Contains(";")
                    Return sString.Substring(0, sString.IndexOf(";"c)).TrimEnd(" "c, Chr(&H9))
                Case Else
                    Return sString.TrimEnd(" "c, Chr(&H9))
            End Select
        End Function

        Protected Overridable Function BasicStr(ByVal sString As String) As String
            Dim lIndex As Integer, lStart As Integer
            Dim sKuerzer As String

            ' Prüfen auf doppelte """"
            lStart = InStr(2, sString, """""", vbBinaryCompare)
            If lStart > 0 Then
                sKuerzer = sString & "  " 'Stellen auffüllen
                lStart = 2
                Do
                    ' The closing quote is the first quote not followed by another quote; each
                    ' doubled pair is skipped. Example: for "a""b" ;c the pair at 3-4 is skipped
                    ' and the quote at 6 closes, so the content is a""b, which the loop below
                    ' turns into a"b.
                    lIndex = InStr(lStart, sKuerzer, """", vbBinaryCompare)
                    If lIndex = 0 OrElse Mid(sKuerzer, lIndex + 1, 1) <> """" Then Exit Do
                    lStart = lIndex + 2
                Loop
                If lIndex = 0 Then lIndex = sKuerzer.Length - 2
                sKuerzer = Mid(sKuerzer, 2, lIndex - 2)
                ' Content of three or four quote characters is reduced to two, and content of
                ' exactly two is reduced to one. Only other content goes through the pair-collapsing
                ' loop below.
                If sKuerzer = """""""""" OrElse sKuerzer = """""""" Then
                    'tripple """ (2+1+2=5) ist 6 oder 5 => 2
                    'tripple """ (1+1+2=4) ist 6 oder 4 => 2
                    sKuerzer = """"""
                ElseIf sKuerzer = """""" Then
                    sKuerzer = """"
                Else
                    'Alle vorhandenen doppelten """" in einfaches " wandeln
                    lIndex = InStr(sKuerzer, """""", vbBinaryCompare)
                    While lIndex > 0
                        ' Keeps the first quote of each pair and drops the second. The search
                        ' continues behind the kept quote after each change.
                        sKuerzer = Left(sKuerzer, lIndex) & Mid(sKuerzer, lIndex + 2)
                        lIndex = InStr(lIndex + 1, sKuerzer, """""", vbBinaryCompare)
                    End While
                End If
            Else
                'Keine doppelten "" enthalten
                lIndex = InStr(2, sString, """", vbBinaryCompare)
                ' Without doubled quotes the value runs to the next quote, or to the end if there
                ' is none. Example: "abc" ;x gives abc, and "abc with no closing quote also gives
                ' abc.
                If lIndex = 0 Then lIndex = sString.Length + 1
                sKuerzer = Mid(sString, 2, lIndex - 2)
            End If
            Return sKuerzer
        End Function

#End Region

    End Class
End Namespace
' ReSharper restore InconsistentNaming
