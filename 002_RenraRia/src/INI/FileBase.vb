' Keeps an INI document in memory as an ordered List of Section objects, one of which is the
' active section that the key, value and comment accessors forward to. Loading runs from the
' FileName setter (byte read with retries) through Decode and LoadFromMemory to SplitLine for each
' line, while output runs through SaveToMemory and JoinLine for each key. Every structural change
' calls OnModified, which sets the dirty flag, restarts the autosave timer and raises Modified. A
' FileSystemWatcher lets OnFileChanged swap in freshly loaded sections. Shared resource strings
' indexed by ResourceIndex supply the error texts and can be replaced through
' ILocalizationResource.
Imports RenraRia.Localization
Imports System.Text
Imports System.IO
Imports System.Threading
Imports System.Timers
Imports System.Environment

Namespace INI
<System.Diagnostics.DebuggerDisplay("INI.File({mv_sFile}): Count = {Count}")>
Partial Public Class FileBase
    Implements ILocalizationResource
    ' #################################################################################################################
    ' Help
    ' Friendfunctions
    ' LoadFromFile  : Path/Filename
    ' Make  : Path/Filename
    '
    ' when Key, Value or Comment begings with Placeholderstring in quotationmarks set the String
    '
    ' #################################################################################################################
    '
    ' Private Fields
    Protected mv_sFile As String = ""
    '
    ' Array of sections in the IniFile - Object
    Protected _aSections As New List(Of Section)

    ' Selected section
    Protected _ActiveSection As Section = Nothing

    ' Type of the inifile default is standard 
    Protected mv_lType As IniType = IniType.Standard

    ' Tabulator for comments
    Protected mv_lCommentTabulator As Integer = 60

    ' File loaded successfully
    Protected _LoadSuccess As Boolean = False

    ' file is readonly
    Protected mv_bReadOnly As Boolean = False

    ' File have to backuped
    Protected mv_bBackup As Boolean = False

    ' under the File is changed
    Protected mv_bDirty As Boolean = False

    ' Copyright
    Protected mv_Copyright As String = "¯ķȴ̳бԬ" & Year(Now) & ", http://www.vendor.example"

    ' define Placeholders chars
    Protected mv_aPlaceHolder As String() = New String() {"z", "|", "$", "$"}

    ' File is coded 
    Protected mv_bCoded As Boolean = False
    ''' <summary>
    ''' Current coding mode; the base Decode resets it to UnCoded on every load, and the CodeType
    ''' setter only records a change when the new value differs from this one.
    ''' </summary>
    Protected mv_CodeType As CodeType = CodeType.Code1

    ' Error-Management
    Public [Error] As ErrorContainer

    ' Determine mode for opening file
    ' read only
    Protected Const mv_ForReading As Integer = 1
    ' open file for writing 
    Protected Const mv_ForWriting As Integer = 2
    ' open file and append 
    Protected Const mv_ForAppending As Integer = 8

    ''' <summary>
    ''' Returned by CreationDate; until the setter runs it holds the default Date value and
    ''' mv_bCreationDateUse stays False.
    ''' </summary>
    Protected mv_CreationDate As Date
    ''' <summary>
    ''' Switched to True by the CreationDate setter and never reset here, so once a date has been
    ''' assigned it stays marked as used.
    ''' </summary>
    Protected mv_bCreationDateUse As Boolean = False

    ''' <summary>
    ''' Time of the last load, taken from the file's LastWriteTime in the FileName setter;
    ''' OnFileChanged ignores watcher events whose disk timestamp is not later than this, and
    ''' SaveTime exposes it.
    ''' </summary>
    Protected _FileTime As Date = Now
    ' ############################################################################
    ' Public Events
    Public Event Modified(sender As FileBase, e As INIEventArgs)

    ''' <summary>
    ''' Central change notification used by the section methods here and, being Protected Friend, by
    ''' Section objects: it marks the file dirty, pushes the autosave timer back by a full interval
    ''' and then tells listeners.
    ''' </summary>
    Protected Friend Sub OnModified(ByVal e As INIEventArgs)

        ' Inifile .Net is changed
        mv_bDirty = True

        ' Set timer for Save interval
        StartAutoSaveTimer()

        ' Raised after mv_bDirty is set, so a handler that reads IsChanged already sees True.
        RaiseEvent Modified(Me, e)

    End Sub
    ' ############################################################################
    ' Public Events
    Public Event SectionNotFound(sender As FileBase, e As INIEventArgs)

    ''' <summary>
    ''' Raised by Item, Section and the section-moving methods whenever a lookup by name or index
    ''' fails, alongside the error recorded in [Error].
    ''' </summary>
    Protected Friend Sub OnSectionNotFound(ByVal e As INIEventArgs)

        ' Listeners receive the requested name or index text in the event arguments, or Nothing
        ' when the Section getter found no active section.
        RaiseEvent SectionNotFound(Me, e)

    End Sub
    ' ############################################################################
    ' Public Events
    Public Event AutoLoaded(sender As FileBase, e As INIEventArgs)

    ''' <summary>
    ''' Raised by the AutoLoad setter only when the value actually changes, after the watcher has
    ''' been started or stopped.
    ''' </summary>
    Public Event AutoLoadModified(sender As FileBase, e As INIEventArgs)

    ''' <summary>
    ''' Raised by the AutoSave setter only on a real change, after the timer has been started,
    ''' stopped or the pending save has run.
    ''' </summary>
    Public Event AutoSaveModified(sender As FileBase, e As INIEventArgs)

    ''' <summary>
    ''' Raised by the SaveInterval setter, but only when assigning the interval to a running timer
    ''' did not throw.
    ''' </summary>
    Public Event AutoSaveIntervalModified(sender As FileBase, e As INIEventArgs)

    ' ############################################################################
    ' Shared Properties
    Public Shared ReadOnly SectionNameInvalidLiterals As String = "_Şȿ̺"

    ''' <summary>
    ''' Name under which LocalResource and SetCurrentCultureName ask the localization base for this
    ''' class's resource section.
    ''' </summary>
    Private Shared ReadOnly _ResourceClassName As String = "FileBase"

    ''' <summary>
    ''' Each member's numeric value is the position of its text in _Resources, and its name is the
    ''' key matched by SetCultureData and returned by ResourceNames, so every resource table must
    ''' keep one entry per member in exactly this order.
    ''' </summary>
    Public Enum ResourceIndex As Integer
        Copyright
        Version
        ErrorSectionNotSelected
        ErrorNoWriteMode
        ErrorFileWriting
        ErrorFileCantOpen
        ErrorBackupNotCreated
        ErrorFileNotExist
        ErrorOneInstance
        ErrorUnknownFileType
        ErrorSectionNotFound
        ErrorSpecialShellFolder
        ErrorPathCantResolved
        ErrorPlaceholderCantDetermined
        ErrorRegistryKeyNotExists
        ErrorPlaceholderUnknown
        ErrorWhileCoding
        MessageErrorFileWriting
        MessageTryAgain
        ErrorSectionIndexLower0
        ErrorSectionIndexGreaterCount
        ErrorSectionNameEmpty
        ErrorSectionIndexOutOfRange
        ErrorCodeLength
        ErrorSecurityBreakAccess
    End Enum

    ''' <summary>
    ''' Shared localization provider fetched once by LocalResource; when it is Nothing only the
    ''' built-in tables from GetLocalResources are used.
    ''' </summary>
    Private Shared WithEvents _LocalizationBase As LanguageResourceBase

    ''' <summary>
    ''' Filled by LocalResource during type initialisation, so the first use of any shared member
    ''' already reads the application culture and the localization base.
    ''' </summary>
    Protected Shared _Resources As String() = LocalResource()

    ''' <summary>
    ''' Stays Nothing until a resource table has been chosen; GetCurrentCultureName falls back to
    ''' the application culture while it is Nothing.
    ''' </summary>
    Private Shared _CurrentCultureName As String

    ''' <summary>
    ''' Indexes the live table directly without a range check, so an index outside the array throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Public Shared Function ResourceString(lIndex As ResourceIndex) As String

        Return _Resources(lIndex)

    End Function

    ''' <summary>
    ''' Chooses one of two built-in tables by comparing the first two characters of the culture
    ''' name, and reports the chosen culture through the ByRef argument; callers that pass the
    ''' literal Nothing get a temporary in its place, so the reported name is discarded.
    ''' </summary>
    Public Shared Function GetLocalResources(ByVal sCultureName As String, ByRef sCurrentCultureName As String) As String()

        ' only for culture independend resources or english 
        If Left(sCultureName, 2) <> "fŤ" Then

            ' set the current culture name
            sCurrentCultureName = ""

            ' Table used for any culture whose first two characters do not match; the ByRef name
            ' has already been set to an empty string.
            Return New String() _
            {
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
                        ""
            }
        End If

        ' set the current culture name
        sCurrentCultureName = "fŤ"

        ' Return en locale resource strings
        Return New String() _
            {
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
                        ""
            }

    End Function

    ''' <summary>
    ''' Builds the initial resource table: a section found in the localization base for the current
    ''' culture is merged through LoadLocalizationFromSection with the built-in table as the third
    ''' argument, otherwise the built-in table alone is returned.
    ''' </summary>
    Private Shared Function LocalResource() As String()
        ' Fill Resource with Values from Resource
        _LocalizationBase = LocalizationBase.LanguageResource

        ' The culture of the running application, not the thread culture, decides which resources
        ' are loaded at start-up.
        Dim sCultureName As String = My.Application.Culture.Name
        Dim aSection As Section = Nothing

        ' load local resourcelanguage
        If _LocalizationBase IsNot Nothing Then aSection = _LocalizationBase.LoadResourceDataSection(sCultureName, _ResourceClassName)

        ' A section was found, so the exact culture name is recorded rather than the two-letter
        ' choice GetLocalResources would report.
        If aSection IsNot Nothing Then

            _CurrentCultureName = sCultureName

            ' Enum member names give LoadLocalizationFromSection the keys in table order.
            Return LanguageResourceBase.LoadLocalizationFromSection(aSection, [Enum].GetNames(GetType(ResourceIndex)),
                                                                    GetLocalResources(sCultureName, Nothing))
        End If

        ' No localized section: the ByRef argument lets GetLocalResources record which built-in
        ' culture was used.
        Return GetLocalResources(sCultureName, _CurrentCultureName)

    End Function

    ''' <summary>
    ''' Exposes the member names of ResourceIndex in declaration order, the same order as the
    ''' resource tables.
    ''' </summary>
    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function

    ' ############################################################################
    ' Methods of the resource interface

    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName

        Return _ResourceClassName

    End Function

    ''' <summary>
    ''' Reports the two cultures that GetLocalResources has built-in tables for.
    ''' </summary>
    Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames

        Return New String() {"fŤ", ""}

    End Function

    '---------------------------------------------------------------------------------------------------------
    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName

        ' Once a table has been chosen its culture is reported; before that the two-letter prefix
        ' of the application culture is checked against the built-in culture.
        If Not _CurrentCultureName Is Nothing Then Return _CurrentCultureName

        Return If(My.Application.Culture.Name.StartsWith("fŤ"), "fŤ", "")

    End Function

    '---------------------------------------------------------------------------------------------------------
    Private Function GetCultureData(ByVal sCultureName As String, ByRef Names As String(), ByRef Values As String()) As Boolean _
        Implements ILocalizationResource.GetCultureData

        ' Names and Values line up index by index because both follow ResourceIndex order.
        Names = [Enum].GetNames(GetType(ResourceIndex))

        If _Resources Is Nothing Then
            ' No table loaded yet: the built-in table for the current culture is handed out
            ' instead.
            Values = GetLocalResources(GetCurrentCultureName(), Nothing)

        Else
            ' A copy is returned, so the caller can edit Values without touching the live table
            ' until SetCultureData is called.
            Values = CType(_Resources.Clone, String())

        End If

        Return True

    End Function

    '---------------------------------------------------------------------------------------------------------
    Private Function SetCultureData(ByVal sCultureName As String, ByVal Names As String(), ByVal Values As String()) As Boolean _
        Implements ILocalizationResource.SetCultureData

        Dim NamesRes As String() = [Enum].GetNames(GetType(ResourceIndex))

        ' sort values after Resourcenames
        Dim ResIdx As ResourceIndex
        ' Starting from the built-in table means any resource name absent from Names keeps its
        ' default text.
        Dim Resources As String() = GetLocalResources(sCultureName, Nothing)

        ' Values must hold at least as many entries as Names; for Names = {"Version", "Foo"} only
        ' the Version slot is replaced and "Foo" is skipped because TryParse fails.
        For i As Integer = 0 To Names.GetUpperBound(0)

            ' get index of NamesRes
            If [Enum].TryParse(Of ResourceIndex)(Names(i), ResIdx) Then

                ' The parsed enum value is the slot position, so the order of Names does not
                ' matter.
                Resources(ResIdx) = Values(i)

            End If

        Next

        ' Set current cultur name
        _CurrentCultureName = sCultureName
        ' Set language resource to given values
        _Resources = Resources

        ' The new table replaces the live one for every FileBase instance, since _Resources is
        ' shared.
        Return True
    End Function

    '---------------------------------------------------------------------------------------------------------
    Private Sub SetCurrentCultureName(ByVal sCultureName As String) Implements ILocalizationResource.SetCurrentCultureName

        ' Switching culture first tries the localization base; only if that produces a table is
        ' the requested name recorded as current.
        Dim aSection As Section = Nothing

        ' load local resourcelanguage
        If _LocalizationBase IsNot Nothing Then aSection =
            _LocalizationBase.LoadResourceDataSection(sCultureName, GetResourceClassName())

        If aSection IsNot Nothing Then

            ' The culture-independent built-in table is passed here as the third argument,
            ' whatever culture was requested.
            _Resources = LanguageResourceBase.LoadLocalizationFromSection(aSection, [Enum].GetNames(GetType(ResourceIndex)),
                                                                          GetLocalResources("", Nothing))

            If _Resources IsNot Nothing Then

                ' Recorded only after a table was actually produced, so a failed lookup leaves the
                ' previous name in place until the fallback below overwrites it.
                _CurrentCultureName = sCultureName

                ' Skips the fallback; the localized table is already installed.
                Exit Sub

            End If

        End If

        ' Set resources
        _Resources = GetLocalResources(sCultureName, _CurrentCultureName)

    End Sub
    ' #################################################################################################################
    ' Public Class Helpers
    Public Class SpecialFolderNames
        Public Shared ReadOnly MyDocuments As String = ""
        Public Shared ReadOnly Desktop As String = ""
        Public Shared ReadOnly DesktopDirectory As String = ""
        Public Shared ReadOnly MyPictures As String = ""
        Public Shared ReadOnly Personal As String = ""
        Public Shared ReadOnly MyMusic As String = ""
        Public Shared ReadOnly System As String = ""
        Public Shared ReadOnly ProgramFiles As String = ""
        Public Shared ReadOnly Temp As String = "PŦɯͱ"
        Public Shared ReadOnly Favorites As String = ""
        Public Shared ReadOnly NetHood As String = ""
        Public Shared ReadOnly PrintHood As String = ""
        Public Shared ReadOnly ApplicationData As String = ""
        Public Shared ReadOnly Cookies As String = ""
        Public Shared ReadOnly History As String = ""
        Public Shared ReadOnly InternetCache As String = ""
        Public Shared ReadOnly LocalApplicationData As String = ""
        Public Shared ReadOnly Programs As String = ""
        Public Shared ReadOnly Recent As String = ""
        Public Shared ReadOnly SendTo As String = ""
        Public Shared ReadOnly StartMenu As String = ""
        Public Shared ReadOnly StartUp As String = ""
        Public Shared ReadOnly Templates As String = ""
        Public Shared ReadOnly MyVideo As String = ""
        Public Shared ReadOnly MyContacts As String = ""
        Public Shared ReadOnly MyDownloads As String = ""
        Public Shared ReadOnly AllUsersDesktop As String = ""
        Public Shared ReadOnly CommonDesktop As String = ""
        Public Shared ReadOnly AllUsersStartMenu As String = ""
        Public Shared ReadOnly CommonStartMenu As String = ""
        Public Shared ReadOnly AllUsersPrograms As String = ""
        Public Shared ReadOnly CommonPrograms As String = ""
        Public Shared ReadOnly AllUsersStartUp As String = ""
        Public Shared ReadOnly CommonStartUp As String = ""
        Public Shared ReadOnly CommonDocuments As String = ""
        Public Shared ReadOnly CommonTemplates As String = ""
        Public Shared ReadOnly CommonMusic As String = ""
        Public Shared ReadOnly CommonPictures As String = ""
        Public Shared ReadOnly CommonVideo As String = ""
        Public Shared ReadOnly CommonDownloads As String = ""
        Public Shared ReadOnly CommonApplicationData As String = ""
        Public Shared ReadOnly CommonProgramFiles As String = ""
    End Class

    ' ############################################################################
    ' Public Methods
    Public Sub New()
        ' [Error] must exist before the first Section is built, because each section is
        ' constructed with this container.
        MyBase.New()
        ' Both parameterless-style constructors start with one unnamed section selected, so key
        ' accessors work before any file is loaded.
        [Error] = New ErrorContainer()
        ' Add first section
        _ActiveSection = New Section([Error], Me)
        ' The new section takes the file type, Standard by default.
        _ActiveSection.INIType = mv_lType
        _aSections.Add(_ActiveSection)
    End Sub

    '---------------------------------------------------------------------------------------------------------
    Public Sub New(er As ErrorContainer)
        MyBase.New()
        ' A missing container is replaced by a fresh one so [Error].Raise never meets Nothing.
        If er Is Nothing Then
            [Error] = New ErrorContainer
        Else
            [Error] = er
        End If
        ' Add first section
        _ActiveSection = New Section([Error], Me)
        _ActiveSection.INIType = mv_lType
        _aSections.Add(_ActiveSection)

    End Sub

    ''' <summary>
    ''' Loads immediately through the FileName setter; no default section is added, so if the file
    ''' cannot be read the instance has no sections and no active section.
    ''' </summary>
    Public Sub New(sFileName As String)
        MyBase.New()
        ' Fehlermanager Instantiieren
        [Error] = New ErrorContainer()
        ' Datei laden
        Me.FileName = sFileName

    End Sub

    ''' <summary>
    ''' Same as the single-argument file constructor but reports load errors into the supplied
    ''' container when one is given.
    ''' </summary>
    Public Sub New(sFileName As String, er As ErrorContainer)
        MyBase.New()
        ' Fehlermanager zuweisen
        If er Is Nothing Then
            [Error] = New ErrorContainer
        Else
            [Error] = er
        End If
        ' Datei laden
        Me.FileName = sFileName

    End Sub

    ' ############################################################################
    ' Show information about the class
    Public Overridable Sub About()

        MessageBox.Show(_Resources(ResourceIndex.Copyright) & "8ġ" &
                        mv_Copyright &
                        Environment.NewLine & _Resources(ResourceIndex.Version) & "8ġ" &
                        Version().ToString(), "", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

#Region "Properties"

    ' ############################################################################
    ' BackUp File
    Public Property Backup() As Boolean
        Get
            Return mv_bBackup
        End Get
        Set(value As Boolean)
            ' Read by the FileName setter before parsing, so it must be set before a file is
            ' loaded; with the file-name constructors the load has already happened and no backup
            ' is made.
            mv_bBackup = value
        End Set
    End Property

    ' ############################################################################
    ' Code/Decode
    ' ############################################################################
    ' XEncodes Array Bytes to codede Array Bytes
    Protected Overridable Function XEncode(sData As String) As Byte()

        ' The base implementation performs no transformation and just converts the text to code
        ' page 1252 bytes.
        Return Encoding.GetEncoding(1252).GetBytes(sData)

    End Function

    ' ############################################################################
    ' XDecodes codede Array Bytes to uncodede Array Bytes
    Protected Overridable Function XDecode(bData As Byte()) As Byte()

        ' Returns the same array it was given; derived types override this to undo their byte
        ' coding.
        Return bData

    End Function

    ' ############################################################################
    ' Decodes codede Array Bytes to uncodede String  
    Protected Overridable Function Decode(bData As Byte()) As String

        ' Side effect: every load through the base Decode marks the instance as UnCoded, replacing
        ' the Code1 default.
        mv_CodeType = CodeType.UnCoded
        ' Code page 1252 is also used by XEncode and Encode, so the round trip of byte values is
        ' symmetric.
        Return Encoding.GetEncoding(1252).GetString(bData)

    End Function

    ''' <summary>
    ''' The base version ignores lType and writes plain code page 1252 bytes.
    ''' </summary>
    Protected Overridable Function Encode(sData As String, lType As CodeType) As Byte()

        Return Encoding.GetEncoding(1252).GetBytes(sData)

    End Function

    ''' <summary>
    ''' Only UnCoded, Code1 and Code2 are accepted; any other value is silently ignored.
    ''' </summary>
    Public Property CodeType() As CodeType
        Get
            Return mv_CodeType
        End Get
        Set(value As CodeType)
            Select Case value
                ' The inner Select compares against the current mode so an unchanged assignment
                ' causes no change notification.
                Case CodeType.UnCoded, CodeType.Code1, CodeType.Code2
                    Select Case mv_CodeType
                        ' Same value as now: nothing happens.
                        Case value
                        Case Else
                            mv_CodeType = value
                            ' Going through IsChanged calls OnModified, so a coding change alone
                            ' is enough to trigger an autosave.
                            IsChanged = True
                    End Select
                Case Else
            End Select
        End Set
    End Property

    ' ############################################################################
    ' SaveInterval Property

    Protected _SaveInterval As Double = 30000 '30 Seconds
    ''' <summary>
    ''' Checked by SaveIfChanged, AutoSaveTimerElapsed and StartAutoSaveTimer; all three return
    ''' early while it is False.
    ''' </summary>
    Protected _AutoSave As Boolean = False
    ''' <summary>
    ''' Created lazily by StartAutoSaveTimer and disposed and set to Nothing by StopAutoSaveTimer;
    ''' both do so only inside a SyncLock on _TimerDeInstall.
    ''' </summary>
    Protected _Timer As System.Timers.Timer
    ''' <summary>
    ''' Lock object that serialises creation and disposal of _Timer between the caller's thread and
    ''' the timer's thread-pool callback.
    ''' </summary>
    Private _TimerDeInstall As Object = New Object

    ' Time for save the file en seconds for AutoSave
    Public Property SaveInterval() As Integer
        Get
            ' The field holds milliseconds; the default 30000 reads back as 30 seconds.
            Return CInt(_SaveInterval / 1000)
        End Get
        Set(value As Integer)

            ' Seconds are stored as milliseconds, so 45 becomes 45000.
            _SaveInterval = (value * 1000)

            ' Save changed
            Try
                ' Applied at once to a running timer; System.Timers.Timer rejects an interval of
                ' zero or less with ArgumentException, which the Catch swallows, and then the
                ' event below is not raised.
                If _Timer IsNot Nothing Then _Timer.Interval = _SaveInterval

                ' Raise event
                RaiseEvent AutoSaveIntervalModified(Me, New INIEventArgs(INIEventArgs.EventCreator.INIFile,
                                                                         INIEventArgs.EventAction.SaveIntervalModified,
                                                                         Nothing))
            Catch
                ' no essential operations
            End Try

        End Set
    End Property

    ' ############################################################################
    ' Autosave enable/disable
    Public Property AutoSave() As Boolean
        Get
            ' Return need of autosave
            Return _AutoSave
        End Get
        Set(value As Boolean)

            ' Only a real change does anything, so repeating the current value neither saves nor
            ' raises AutoSaveModified.
            If Not value = _AutoSave Then

                ' Set property
                _AutoSave = value

                Select Case value

                    ' The field is assigned before this branch because SaveIfChanged and
                    ' StartAutoSaveTimer both exit early while _AutoSave is False.
                    Case True

                        ' AutoSave enabled
                        If mv_bDirty Then
                            ' File was changed -> save and start timer 
                            SaveIfChanged()
                            ' Enabling with pending changes saves them at once and then keeps the
                            ' timer running for further edits.
                            StartAutoSaveTimer()
                        Else
                            ' Stop timer
                            StopAutoSaveTimer()
                        End If

                    ' Disabling disposes the timer, so edits made afterwards are not saved
                    ' automatically.
                    Case Else
                        ' Stop timer
                        StopAutoSaveTimer()

                End Select

                ' Raise event
                RaiseEvent AutoSaveModified(Me, New INIEventArgs(INIEventArgs.EventCreator.INIFile,
                                                                 INIEventArgs.EventAction.AutoSaveModified,
                                                                 Nothing))

            End If

        End Set
    End Property

    ' ############################################################################
    ' Save function called by the timer
    Protected Sub AutoSaveTimerElapsed(sender As Object, e As ElapsedEventArgs)

        ' Nothing to save
        If _aSections.Count = 0 Then
            ' No sections to save, so the timer is disposed rather than left firing.
            StopAutoSaveTimer()
            ' System.Timers.Timer raises Elapsed on a thread-pool thread because no
            ' SynchronizingObject is set, so this handler and the Save call below run off the
            ' caller's thread.
            Exit Sub
        End If

        ' Autosave disabled
        If _AutoSave = False Then Exit Sub

        ' A save needs both pending changes and a file name; a successful save disposes the timer,
        ' while a failed one leaves it auto-resetting, so the save is retried every interval.
        If IsChanged = True AndAlso (String.IsNullOrEmpty(mv_sFile) = False) Then

            ' Save file
            If Save(False) = True Then StopAutoSaveTimer()

        End If

    End Sub

    ' ############################################################################
    ' Synchron Save function
    Protected Sub SaveIfChanged()

        ' Nothing to save
        If _aSections.Count = 0 Then
            ' Same guards as the timer handler, but the save runs synchronously on the caller's
            ' thread and the timer is left as it is.
            StopAutoSaveTimer()
            Exit Sub
        End If

        ' Autosave disabled
        If _AutoSave = False Then Exit Sub

        ' Without a file name there is nowhere to save, so the changes stay pending.
        If IsChanged = True AndAlso (String.IsNullOrEmpty(mv_sFile) = False) Then
            ' Save file
            Save(False)
        End If

    End Sub

    ' ############################################################################
    ' Start save timer
    Protected Sub StartAutoSaveTimer()

        ' With autosave off, OnModified only sets the dirty flag and no timer is ever created.
        If _AutoSave = False Then Exit Sub

        ' The lock keeps a concurrent StopAutoSaveTimer from disposing the timer between the
        ' Nothing check and Start.
        SyncLock _TimerDeInstall

            ' First change after enabling: the timer is created with the current interval and
            ' wired to AutoSaveTimerElapsed.
            If _Timer Is Nothing Then
                ' Create new timer
                _Timer = New System.Timers.Timer(_SaveInterval)
                ' Add Handler
                AddHandler _Timer.Elapsed, AddressOf AutoSaveTimerElapsed
            Else
                ' Stop timer
                _Timer.Stop()
                _Timer.AutoReset = True
            End If

            ' Stopping and starting again restarts the countdown, so each change pushes the save
            ' back: with a 30 s interval, edits at 0 s and 20 s lead to a save at about 50 s.
            _Timer.Start()

        End SyncLock

    End Sub

    ' ############################################################################
    ' Stop save timer
    Protected Sub StopAutoSaveTimer()

        ' Takes the same lock as StartAutoSaveTimer so a timer is never disposed while it is being
        ' restarted.
        SyncLock _TimerDeInstall

            ' Nothing to release; the SyncLock is left normally through Exit Sub.
            If _Timer Is Nothing Then Exit Sub

            ' Release timer
            _Timer.Stop()
            ' The handler is detached before disposal so the released timer keeps no reference to
            ' this instance.
            RemoveHandler _Timer.Elapsed, AddressOf AutoSaveTimerElapsed
            _Timer.Close()
            _Timer.Dispose()
            ' Cleared so the next StartAutoSaveTimer builds a fresh timer.
            _Timer = Nothing

        End SyncLock

    End Sub

    ' ############################################################################
    ' Save time
    Public ReadOnly Property SaveTime() As Date
        Get
            ' Last load time taken from the file on disk; OnFileChanged compares watcher events
            ' against it and ReLoad copies it from the newly loaded instance.
            Return _FileTime
        End Get

    End Property

    ' ############################################################################
    ' AutoLoad property and implementation
    Protected _AutoLoad As Boolean = False

    ' ############################################################################
    ' Get the need of AutoLoad
    Public Property AutoLoad() As Boolean
        Get
            ' Reports the requested state; with no file name StartWatcher does nothing, so True
            ' does not guarantee a running watcher.
            Return _AutoLoad
        End Get
        Set(value As Boolean)

            ' Only a real change starts or stops watching and raises AutoLoadModified.
            If value <> _AutoLoad Then

                ' Stored before the watcher is touched, so an exception from StartWatcher leaves
                ' the flag True.
                _AutoLoad = value

                If value = False Then

                    ' Stop watching
                    StopWatcher()

                ElseIf value = True Then

                    ' Set up the watching of the File change on hd (FileSystemWatcher)
                    StartWatcher()

                End If
                ' Refreshing autoload state raise event
                RaiseEvent AutoLoadModified(Me, New INIEventArgs(INIEventArgs.EventCreator.INIFile,
                                                                 INIEventArgs.EventAction.AutoLoadModified,
                                                                 Nothing))

            End If

        End Set
    End Property

    ' ############################################################################
    ' Sub for start watching
    Protected Sub StartWatcher()
        ' Starts the watching on file changing on harddisk
        ' File specified
        If String.IsNullOrEmpty(mv_sFile) Then Exit Sub

        ' The lock pairs with StopWatcher so the watcher is not disposed while it is being
        ' configured.
        SyncLock _SyncIOWatcher

            ' Created once and then reused; only Changed events are handled, so creating, renaming
            ' or deleting the file does not trigger a reload.
            If _IOWatcher Is Nothing Then
                ' Create new
                _IOWatcher = New System.IO.FileSystemWatcher

                ' Event binding
                AddHandler _IOWatcher.Changed, AddressOf OnFileChanged

            End If

            ' set watching parameters
            Try
                ' BeginInit and EndInit delay activation until Path, Filter and
                ' EnableRaisingEvents are all set.
                _IOWatcher.BeginInit()
                ' The watcher watches the file's directory filtered to its exact name; a directory
                ' that does not exist makes this assignment throw, and the exception leaves the
                ' method after EndInit in the Finally.
                _IOWatcher.Path = Path.GetDirectoryName(mv_sFile)
                _IOWatcher.Filter = Path.GetFileName(mv_sFile)

                ' Turns events on even when WatcherSuspend was set earlier.
                _IOWatcher.EnableRaisingEvents = True
            Finally
                ' Stop init
                _IOWatcher.EndInit()
            End Try

        End SyncLock

    End Sub

    ' ############################################################################
    ' Sub for stoping watching
    Protected Sub StopWatcher()

        ' Checked before taking the lock; if no watcher exists there is nothing to release.
        If _IOWatcher Is Nothing Then Exit Sub

        ' Watching is switched off and the handler detached before disposal, so no reload starts
        ' for the discarded watcher.
        SyncLock _SyncIOWatcher

            ' deactivate watching
            Try
                _IOWatcher.BeginInit()

                ' disable events
                _IOWatcher.EnableRaisingEvents = False

                ' Detach Handler
                RemoveHandler _IOWatcher.Changed, AddressOf OnFileChanged

            Finally
                _IOWatcher.EndInit()
            End Try

            ' Dispose
            _IOWatcher.Dispose()
            ' Cleared so a later StartWatcher builds a new watcher.
            _IOWatcher = Nothing

        End SyncLock

    End Sub

    ' ############################################################################
    ' Autoload watching avtivity 
    Protected Property WatcherSuspend() As Boolean
        Get
            ' The stored suspend flag, kept separately from the watcher's own EnableRaisingEvents.
            Return _WatcherSuspend
        End Get
        Set(value As Boolean)

            ' Unchanged value: the watcher is not touched.
            If value = _WatcherSuspend Then Exit Property

            ' Pause listener (prevents Raise event AutoLoad if true is set from other methods)
            If _IOWatcher IsNot Nothing Then

                ' Suspending sets EnableRaisingEvents to False, so changes to the file are not
                ' reported while the flag is True; exceptions from the watcher are swallowed.
                Try
                    _IOWatcher.BeginInit()
                    _IOWatcher.EnableRaisingEvents = Not value
                Catch
                Finally
                    _IOWatcher.EndInit()
                End Try

            End If
            ' Stored even when no watcher exists, but StartWatcher does not read it.
            _WatcherSuspend = value

        End Set
    End Property

    ' ############################################################################
    ' AutoLoad cotnaining filesystemwatcher
    Protected _IOWatcher As System.IO.FileSystemWatcher
    ''' <summary>
    ''' Lock object shared by StartWatcher and StopWatcher around every create, configure and
    ''' dispose of _IOWatcher.
    ''' </summary>
    Protected _SyncIOWatcher As Object = New Object

    ' Autoload watching suspend flag
    Private _WatcherSuspend As Boolean = False

    ' ############################################################################
    ' Overridable method for succesor medthods
    Protected Overridable Function _InternLoad() As FileBase

        ' Standard Implementation
        Return New FileBase(mv_sFile)

    End Function

    ''' <summary>
    ''' Serialises OnFileChanged, since FileSystemWatcher can raise several Changed events for one
    ''' write on thread-pool threads.
    ''' </summary>
    Private _LoadByEventSync As Object = New Object

    Private _ThreadSaveSave As Object = New Object

    ' Get LoadSuccess property >> the file was loaded immediatly
    Public ReadOnly Property LoadSuccess() As Boolean
        Get
            ' True only after the FileName setter has read and parsed the file; every failure path
            ' leaves it False.
            Return _LoadSuccess
        End Get
    End Property

    ' ############################################################################
    ' Method who will be starting asynchron by a changed file 
    Protected Sub OnFileChanged(sender As Object, e As FileSystemEventArgs)

        ' Runs on a watcher thread; the lock makes concurrent change events reload one after
        ' another instead of swapping section lists at the same time.
        SyncLock _LoadByEventSync

            ' Check changing time: the change act accepted only if LastWriteTime of file later then the savetime
            ' this prevents reload by saving the file from the owen instance
            Dim fi As New System.IO.FileInfo(e.FullPath)

            ' Reloads only when the disk timestamp is later than _FileTime; an event for a file
            ' not newer than the last load or save time is dropped.
            If System.DateTime.Compare(_FileTime,
                                       fi.LastWriteTime) >= 0 Then Exit Sub

            ' Reload file
            Dim newIniData As FileBase
            ' Counts failed load attempts; the file may still be locked by the program that is
            ' writing it.
            Dim Counter As Integer = 0

            ' Up to five attempts: after the fifth failure the counter reaches 5 and the handler
            ' returns with the current sections untouched, so at most four 50 ms pauses (200 ms)
            ' are spent.
            Do

                ' Reload file as FileBase
                newIniData = _InternLoad()

                ' It can be reading the file, leave loop
                If newIniData.LoadSuccess = True Then Exit Do

                ' Set Data to nothing for reload 
                newIniData = Nothing

                ' loading cancelled
                Counter += 1
                ' Gives up silently; no error is raised and AutoLoaded is not raised.
                If Counter = 5 Then Exit Sub

                ' wait
                Thread.Sleep(50)

            Loop

            ' Save declarations in Section-Array
            Dim PreviewSections As New List(Of Section)
            ' The old section objects are kept so they can be told about the reload after the list
            ' has been replaced.
            PreviewSections.AddRange(_aSections)
            ' The list is emptied in place rather than replaced, so the same List instance stays
            ' in use.
            _aSections.Clear()

            ' VariantType.Array Or VariantType.Object is 8201, which differs from the names case
            ' 8200 (Array Or String), so Sections returns the Section objects themselves.
            Dim aSectionData As Section() = DirectCast(newIniData.Sections(VariantType.Array Or VariantType.Object), Section())

            ' copy new Data in _Sections
            For i As Integer = 0 To aSectionData.GetUpperBound(0)
                ' The loaded sections are handed to this instance so their later changes report to
                ' this file rather than to the discarded temporary one.
                aSectionData(i).SetParentInternal(Me)
            Next

            ' Copy data in array
            _aSections.AddRange(aSectionData)

            ' File data
            _FileTime = newIniData.SaveTime
            ' _FileTime now matches the reloaded file, so the watcher event caused by this same
            ' write is not processed again.
            newIniData = Nothing
            ' Nothing changed
            mv_bDirty = False

            ' Raise event
            For i As Integer = 0 To PreviewSections.Count - 1

                ' Finds the replacement by name; a section that no longer exists raises the
                ' not-found error and SectionNotFound, and an empty name returns Nothing without
                ' error, leaving SectionNew Nothing.
                Dim SectionNew As Section = Item(PreviewSections(i).Name)

                ' raise event directly in the section-instance
                PreviewSections(i).RaiseAutoLoad(
                    New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.AutoLoad,
                                     PreviewSections(i), SectionNew))

            Next

            ' Dispose
            PreviewSections.Clear()

            ' Raise event for successfully loading
            RaiseEvent AutoLoaded(Me, New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.AutoLoad, Nothing))

        End SyncLock

    End Sub

    ' ############################################################################
    ' Method causes the file which is actuall in memory will be loaded from hard disk
    Public Sub ReLoad(Optional sFileName As String = Nothing)

        ' A new file name first saves the current content under the old name, then switches the
        ' name before loading.
        If Not String.IsNullOrEmpty(sFileName) Then

            ' Save file before reload
            Save(False)

            ' Set new Filename
            mv_sFile = sFileName

        End If

        ' Reload file
        Dim newIniData As FileBase = _InternLoad()

        ' Save declarations in Section-Array
        Dim PreviewSections As New List(Of Section)
        ' Same section swap as OnFileChanged, but without the timestamp check or retries.
        PreviewSections.AddRange(_aSections)
        _aSections.Clear()

        ' With the base _InternLoad a file that cannot be read yields an instance without
        ' sections, so this instance ends up with an empty section list.
        Dim aSectionData As Section() = DirectCast(newIniData.Sections(VariantType.Array Or VariantType.Object), Section())

        ' copy new Data in _Sections
        For i As Integer = 0 To aSectionData.GetUpperBound(0)

            ' The new sections now report changes to this instance.
            aSectionData(i).SetParentInternal(Me)

        Next

        ' Copy data in array
        _aSections.AddRange(aSectionData)

        ' File data
        _FileTime = newIniData.SaveTime
        ' Reloaded content is treated as saved: mv_bDirty is cleared below.
        newIniData = Nothing
        ' Nothing changed
        mv_bDirty = False

        ' Raise event
        For i As Integer = 0 To PreviewSections.Count - 1

            ' Each old section receives its replacement (or Nothing when it vanished) through its
            ' own RaiseAutoLoad.
            Dim SectionNew As Section = Item(PreviewSections(i).Name)

            ' raise event directly in the section-instance
            PreviewSections(i).RaiseAutoLoad(
                New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.AutoLoad,
                                 PreviewSections(i), SectionNew))

        Next

        ' Dispose
        PreviewSections.Clear()

        ' Raise event for successfully loading
        RaiseEvent AutoLoaded(Me, New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.AutoLoad, Nothing))

    End Sub

#End Region

#Region "Proerties fo Default Access for Section"

    ' ############################################################################
    ' Default property which returns from the ACTIV Section
    Default Public ReadOnly Property Comment(ByVal sName As String) As String
        Get
            ' Without an active section an error is recorded and an empty string returned instead
            ' of throwing.
            If _ActiveSection Is Nothing Then
                [Error].Raise(-2147221497, _Resources(ResourceIndex.ErrorSectionNotSelected), "", sName)
                Return ""
            End If

            ' Forwards to the active section's default property with the same name argument.
            Return _ActiveSection(sName)
        End Get

    End Property

    ''' <summary>
    ''' Column used by JoinLine to align comments of Standard files; it affects only output, not
    ''' parsing.
    ''' </summary>
    Public Property CommentTabulator() As Integer
        Get
            Return mv_lCommentTabulator

        End Get
        Set(value As Integer)
            mv_lCommentTabulator = value
        End Set

    End Property

#End Region

    ' ############################################################################
    ' Membermethods for The Own Members
    Public Function Count() As Integer

        ' Counts sections, including an unnamed leading section.
        Return _aSections.Count

    End Function

    ' If empty prepared way to count
    Public Function KeyCount() As Integer
        ' Test with emty KeyCount
        If (_aSections Is Nothing) Then Return 0
        ' Count keys in file
        Dim nAll As Integer = 0
        ' Sums each section's Count, so comment-only and empty lines are included.
        For nCount As Integer = 0 To _aSections.Count - 1

            nAll += ((_aSections(nCount)).Count)

        Next

        Return nAll

    End Function

    ' ############################################################################
    ' Extended version of KeyCount
    Public Function KeyCountEx(ByRef lKeyCount As Integer, Optional ByRef lCommentOnly As Integer = 0,
                               Optional ByRef lEmpty As Integer = 0) As Integer

        ' Returns every line as nAll, while the ByRef arguments split it into real keys,
        ' comment-only lines and empty lines.
        If (_aSections Is Nothing) Then Return 0

        ' Count keys in file
        Dim nAll As Integer = 0
        Dim bCommentOnly As Boolean
        Dim bEmpty As Boolean

        ' Set return values
        lKeyCount = 0
        ' All three outputs are reset first, so the caller's earlier values never leak into the
        ' result.
        lCommentOnly = 0
        lEmpty = 0

        For nCount As Integer = 0 To _aSections.Count - 1

            ' Keys() is taken as an array per section; a section returning Nothing or an empty
            ' array adds nothing.
            Dim aKeys As Key() = _aSections(nCount).Keys()

            ' Count
            If aKeys IsNot Nothing AndAlso aKeys.Length <> 0 Then

                nAll += aKeys.Length

                For nKeyCount As Integer = 0 To aKeys.GetUpperBound(0)

                    Dim CActiveKey As Key = aKeys(nKeyCount)

                    bCommentOnly = CActiveKey.IsCommentOnly
                    bEmpty = CActiveKey.IsEmpty
                    ' CInt(True) is -1 in Visual Basic, so subtracting it adds 1: a comment-only
                    ' key moves lCommentOnly from 0 to 1.
                    lCommentOnly -= CInt(bCommentOnly)
                    lEmpty -= CInt(bEmpty)
                    ' A key counts as a real key only when it is neither comment-only nor empty;
                    ' one that is both raises both other counters but not lKeyCount.
                    If Not (bCommentOnly Or bEmpty) Then lKeyCount += 1

                    CActiveKey = Nothing

                Next

            End If

        Next

        Return nAll

    End Function

    ''' <summary>
    ''' Returns the string built at construction, which embeds the year current at that time.
    ''' </summary>
    Public Function CopyRight() As String

        Return (mv_Copyright)

    End Function

    ' ############################################################################
    ' Create new file with name of path
    Public Function Create(sFile As String) As Boolean

        ' Remembering the error count lets the method tell whether loading the file through
        ' FileName raised any new error.
        Dim nErrors As Integer = [Error].Count()
        Dim sValue As String
        ' Also the result when a file is already attached: the method then returns False without
        ' recording an error.
        Create = False

        ' Works only on an instance that has not loaded a file, since FileName refuses a second
        ' name.
        If (String.IsNullOrEmpty(mv_sFile)) Then

            ' Only if not loaded from file
            ' File has to exist not
            If Not System.IO.File.Exists(sFile) = True Then

                Try

                    ' Make initial datas
                    sValue =
                        ":" &
                        Path.GetFileName(sFile) &
                        "" & Chr(169) & "7Ĵȳ̱Ь" & Year(Now()) & ""

                    ' Writes the initial text with overwrite semantics (append is False) in the
                    ' default encoding.
                    My.Computer.FileSystem.WriteAllText(sFile, sValue, False, Encoding.Default)

                Catch ex As Exception

                    ' The write failure is recorded and nothing is loaded.
                    [Error].Raise(-2147221496, ex.Message, "", sFile)
                    Create = False
                    Exit Function

                End Try

            End If

            ' Set filename
            Me.FileName = sFile

            ' Compare error count before and after set Filename 
            If nErrors = [Error].Count() Then

                ' successfully created
                OnModified(New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.Create, Nothing))

                ' True only when neither the write nor the load added an error.
                Return True

            End If

            Return False

        End If

    End Function

    '------------------------------------------------------------------------------------------------------------------------------
    ' CreationDate property
    Public Property CreationDate() As Date
        Get
            ' Plain storage; the setter additionally flags the date as in use.
            Return mv_CreationDate
        End Get
        Set(value As Date)
            ' Setting the date always flags it as used, even when the assigned value equals the
            ' current one.
            mv_CreationDate = value
            mv_bCreationDateUse = True
        End Set
    End Property

    ' ############################################################################
    ' Function will return actual FireFox-Path from Registry if exists
    Public Function FFPath() As String

        ' Static locals in an instance method live per instance, so a found path is cached for
        ' this object; an empty result is not cached and the registry is read again on the next
        ' call.
        Static sFFPath As String = Nothing

        ' Cached result short-circuits all registry reads.
        If Not String.IsNullOrEmpty(sFFPath) Then Return sFFPath

        ' Search path for various versions of the Browser FireFox

        sFFPath = ReadRegistryValue("", "TŢɶͩ", "")
        ' Lookups run in a fixed order and the first non-empty value wins.
        If String.IsNullOrEmpty(sFFPath) = False Then GoTo ExitFFPath

        sFFPath = ReadRegistryValue("", "", "")
        If String.IsNullOrEmpty(sFFPath) = False Then GoTo ExitFFPath

        sFFPath = ReadRegistryValue("", "", "")
        If String.IsNullOrEmpty(sFFPath) = False Then GoTo ExitFFPath

        sFFPath = ReadRegistryValue("", "", "")
        If String.IsNullOrEmpty(sFFPath) = False Then GoTo ExitFFPath

        sFFPath = ReadRegistryValue("", "", "")

        If String.IsNullOrEmpty(sFFPath) = False Then

            ' Keeps the text before a marker minus one more character: a marker at index 10 gives
            ' the first 9 characters. A missing marker or one at index 0 gives a negative length,
            ' Substring throws, and the second group of lookups is tried.
            Try
                sFFPath = sFFPath.Substring(0, sFFPath.IndexOf("",
                                                                 System.StringComparison.Ordinal) -
                                                1)
            Catch
                GoTo TestWithVersion2XXX
            End Try

            GoTo ExitFFPath

        End If

' Second group of lookups, reached when trimming the earlier value failed.
TestWithVersion2XXX:

        sFFPath = ReadRegistryValue("", "TŢɶͩ", "")
        If String.IsNullOrEmpty(sFFPath) = False Then GoTo ExitFFPath

        sFFPath = ReadRegistryValue("", "", "")

        If String.IsNullOrEmpty(sFFPath) = False Then

            Try
                sFFPath = sFFPath.Substring(0, sFFPath.IndexOf("",
                                                                 System.StringComparison.OrdinalIgnoreCase) -
                                                1)
            Catch
                ' Trimming failed here too, so no path is reported.
                sFFPath = Nothing
            End Try

        End If

ExitFFPath:

        Return sFFPath

    End Function

    ' ############################################################################
    ' Function will return actual FireFox-Data-Path from Registry if exists
    Public Function FFDataPath() As String

        ' A value found here takes precedence; otherwise the program path from FFPath is used.
        Dim sData As String = ReadRegistryValue("",
                                 "",
                                 "")
        If String.IsNullOrEmpty(sData) Then sData = FFPath()

        Return sData

    End Function

    ' ############################################################################
    ' Own version of GetSetting, returns Nothing if the value can't be read
    Protected Function ReadRegistryValue(sPath As String, sKey As String, sDef As String) As String

        ' Any failure, including a key path GetValue rejects, becomes Nothing; GetValue itself
        ' returns Nothing when the key does not exist and sDef when the value name is missing.
        Try

            ' TryCast turns a value of a non-string kind, such as a number, into Nothing instead
            ' of throwing.
            Return TryCast(My.Computer.Registry.GetValue(sPath, sKey, sDef), String)
        Catch ex As System.NullReferenceException
            Return Nothing
        Catch
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Setting a name loads the file; the getter only returns the stored name.
    ''' </summary>
    Public Overridable Property FileName() As String
        Get

            Return (mv_sFile)

        End Get
        Set(value As String)

            ' Per-instance error identifier passed to every Raise in this setter.
            Static ErrId As String = ""

            ' Only the first successful assignment loads a file; once mv_sFile is set, any further
            ' assignment records ErrorOneInstance and changes nothing.
            If (String.IsNullOrEmpty(mv_sFile)) Then
                ' Reset at the start so every failure path below leaves LoadSuccess False.
                _LoadSuccess = False

                ' A missing file is reported below and leaves the instance without a name.
                If System.IO.File.Exists(value) = True Then

                    ' The name is stored before reading, so even if reading fails the instance
                    ' stays bound to it and refuses other names.
                    mv_sFile = value

                    ' get file for time
                    Dim ffile As New System.IO.FileInfo(value)

                    ' Taken before reading so OnFileChanged can ignore change events that are not
                    ' newer than this load.
                    _FileTime = ffile.LastWriteTime

                    ' The writability check runs only for instances not marked ReadOnly; it
                    ' records an error but does not stop the load.
                    If mv_bReadOnly = False Then

                        ' Expectational test for read only and Full Disk
                        Try

                            ' A read-only attribute or a drive with no free space counts as not
                            ' writable; any exception from the check is reported the same way.
                            If ffile.IsReadOnly = True OrElse
                               My.Computer.FileSystem.GetDriveInfo(value).TotalFreeSpace = 0 Then _
                                [Error].Raise(-2147221495, _Resources(ResourceIndex.ErrorNoWriteMode), ErrId,
                                            value)

                        Catch ex As Exception

                            [Error].Raise(-2147221495, _Resources(ResourceIndex.ErrorNoWriteMode), ErrId,
                                        value)

                        End Try

                    End If

                    ' The read loop exits with nBytes filled, or leaves the property after
                    ' recording an error.
                    Dim nBytes() As Byte
                    Dim i As Integer = 0

                    ' Retries on IOException, typically while another process still holds the file
                    ' open.
                    Do

                        Try

                            ' Read file from disk
                            Using FS As New FileStream(value, FileMode.Open, FileAccess.Read,
                                                       FileShare.Read, 4096)

                                ' Length is converted to Integer, so a file larger than
                                ' Integer.MaxValue bytes fails here and is reported through the
                                ' general Catch below.
                                Dim lLength As Integer = CInt(FS.Length)

                                ' Read File in Byte Array
                                ReDim nBytes(lLength - 1)

                                ' Shifting by 12 divides by 4096: a 10000-byte file gives 2 full
                                ' blocks (8192 bytes) and a remainder of 1808 below.
                                Dim nBlocks As Integer = lLength >> 12

                                Dim nRest As Integer = lLength Mod 4096

                                Dim Size As Integer = 0

                                ' reads the file in blocks
                                Try
                                    For nBlock As Integer = 0 To nBlocks - 1

                                        FS.Read(nBytes, Size, 4096)
                                        Size += 4096

                                    Next

                                    ' The partial last block is read only when the length is not a
                                    ' multiple of 4096.
                                    If nRest > 0 Then FS.Read(nBytes, Size, nRest)
                                Catch ex As Exception

                                    ' The block-read error is reported and the property is left;
                                    ' the Using block still disposes the stream.
                                    [Error].Raise(-2147221496,
                                                _Resources(ResourceIndex.ErrorFileWriting) & "8ġ" & ex.Message, ErrId, mv_sFile)

                                    ' Exit Property inside Using still runs the Finally and the
                                    ' disposal.
                                    Exit Property

                                Finally

                                    ' Close the file regardless of the result
                                    FS.Close()

                                End Try

                            End Using

                            ' Read complete file
                            nBytes = My.Computer.FileSystem.ReadAllBytes(value)

                        Catch ex1 As System.IO.IOException

                            ' The counter reaches 15 on the fifteenth failure and the load is
                            ' abandoned; before that 14 pauses of 10 ms (140 ms) are spent
                            ' waiting.
                            i += 1

                            If i = 15 Then
                                ' Error Description
                                [Error].Raise(-2147221496,
                                            _Resources(ResourceIndex.ErrorFileCantOpen) & "8ġ" & ex1.Message, ErrId, value)

                                Exit Property
                            End If

                            Thread.Sleep(10)
                            ' Starts the next attempt from opening the stream again.
                            Continue Do

                        Catch ex2 As Exception
                            ' Error Description
                            [Error].Raise(-2147221496, _Resources(ResourceIndex.ErrorFileCantOpen) & "8ġ" & ex2.Message, ErrId, value)

                            ' Non-I/O errors are not retried.
                            Exit Property

                        End Try

                        ' Reached only after both reads succeeded.
                        Exit Do

                    Loop

                    ' Copy into backup file
                    If mv_bBackup = True Then

                        Try

                            ' The backup is a copy beside the original with its extension changed,
                            ' overwriting any earlier backup; a failure is reported but loading
                            ' continues.
                            My.Computer.FileSystem.CopyFile(value, System.IO.Path.ChangeExtension(value, "*šɣͪ"),
                                                            True)

                        Catch ex As Exception

                            [Error].Raise(-2147221496,
                                        _Resources(ResourceIndex.ErrorBackupNotCreated), ErrId, value)

                        End Try

                    End If

                    ' Copy Datas
                    LoadFromMemory(Decode(nBytes))

                    ' Set only after parsing finished, which OnFileChanged relies on to know a
                    ' temporary load worked.
                    _LoadSuccess = True

                Else
                    ' The name is not stored, so a later assignment may try another file.
                    [Error].Raise(-2147221494, _Resources(ResourceIndex.ErrorFileNotExist), ErrId, value)

                End If

            Else

                ' Refused because this instance already holds a file name.
                [Error].Raise(-2147221493, _Resources(ResourceIndex.ErrorOneInstance), ErrId, value)

            End If

        End Set
    End Property

    ' ############################################################################
    ' Copy data in the instance from a data stream
    Public Overridable Sub LoadFromMemory(sData As String)

        ' see with different systems the line feed
        Dim sDataArray As String() = ("" & sData).Split(New [String]() {""}, StringSplitOptions.None)
        ' Receives the lines of one section chunk at a time.
        Dim lLineArray As String()

        ' Set the property for the ownership of their sections
        For nCount As Integer = 0 To _aSections.Count - 1

            ' Old sections owned by this file lose their Parent before the list is cleared, so
            ' references to them held elsewhere no longer report to this file.
            Dim ParentFile As FileBase = _aSections(nCount).Parent

            If ParentFile Is Me Then _aSections(nCount).Parent = Nothing

        Next

        ' delete the sections
        _aSections.Clear()
        ' Capacity is reserved for one section per chunk and trimmed again after the loop.
        _aSections.Capacity = sDataArray.Length

        Dim NewSection As Section
        Dim i, j, INext As Integer

        For i = 0 To sDataArray.GetUpperBound(0)

            ' Every chunk becomes a section, even an empty one, so the list is never left empty
            ' after a parse.
            NewSection = New Section([Error], Me)
            _aSections.Add(NewSection)

            With NewSection

                ' Copy type in the sections
                .INIType = mv_lType

                ' Check Section tag
                lLineArray = sDataArray(i).Split(New [String]() {""}, StringSplitOptions.None)

                If lLineArray IsNot Nothing AndAlso lLineArray.Length > 0 Then

                    ' The section name is the text before the first ']' on the chunk's first line:
                    ' "Main] x" gives "Main" and the rest of that line is dropped.
                    INext = lLineArray(0).IndexOf("]"c)

                    Select Case INext

                        ' A first line without ']' leaves the section nameless, which is how text
                        ' before the first header becomes the leading unnamed section.
                        Case Is > -1

                            ' [Section]
                            ._Name = lLineArray(0).Substring(0, INext)

                        Case Else

                            ' Section is first
                    End Select

                    For j = 1 To lLineArray.GetUpperBound(0)
                        ' copy keys
                        .AddKeyInternal(SplitLine(lLineArray(j)))

                    Next

                End If

            End With

        Next

        ' Releases the capacity reserved above.
        _aSections.TrimExcess()

        ' Set activ section
        If _aSections.Count > 0 Then
            ' Loading always selects the first section, discarding any previous selection.
            _ActiveSection = _aSections(0)

        Else
            _ActiveSection = Nothing

        End If

    End Sub

    ' ############################################################################
    ' Copy data in the instance from a data stream
    Public Overridable Sub LoadFromMemory(sData As Byte())
        ' Shared decoding for all ini files
        LoadFromMemory(Decode(sData))

    End Sub

    '------------------------------------------------------------------------------------------------------------------------------
    Public Shared Function GetSpecialFolderPath(sFolder As String) As String

        ' Keys are lowercased before matching; the result is a folder from
        ' Environment.GetFolderPath, a registry value, or an empty string for unknown keys. A
        ' Nothing argument throws at ToLower.
        Select Case sFolder.ToLower

            Case ""
                Return GetFolderPath(SpecialFolder.Personal)
            Case "", ""
                Return GetFolderPath(SpecialFolder.DesktopDirectory)
            Case ""
                Return GetFolderPath(SpecialFolder.MyPictures)
            Case ""
                Return GetFolderPath(SpecialFolder.Personal)
            Case ""
                Return GetFolderPath(SpecialFolder.MyMusic)
            Case ""
                Return GetFolderPath(SpecialFolder.System)
            Case ""
                Return GetFolderPath(SpecialFolder.ProgramFiles)
            Case "pŦɯͱ"
                ' ExpandEnvironmentVariables leaves unknown variable references unchanged.
                Return ExpandEnvironmentVariables("#űɡͮѲԤ")
            Case ""
                Return GetFolderPath(SpecialFolder.Favorites)
            Case ""
                Try
                    ' GetValue returns Nothing for a missing key, ToString then throws, and the
                    ' Catch turns that into an empty string, the same result as an unknown key.
                    Return My.Computer.Registry.GetValue("", "", "").ToString()

                Catch ex As Exception
                    Return ""

                End Try

            Case ""
                Try
                    Return My.Computer.Registry.GetValue("", "", "").ToString()

                Catch ex As Exception
                    Return ""

                End Try

            Case ""
                Return GetFolderPath(SpecialFolder.ApplicationData)
            Case ""
                Return GetFolderPath(SpecialFolder.Cookies)
            Case ""
                Return GetFolderPath(SpecialFolder.History)
            Case ""
                Return GetFolderPath(SpecialFolder.InternetCache)
            Case ""
                Return GetFolderPath(SpecialFolder.LocalApplicationData)
            Case ""
                Return GetFolderPath(SpecialFolder.Programs)
            Case ""
                Return GetFolderPath(SpecialFolder.Recent)
            Case ""
                Return GetFolderPath(SpecialFolder.SendTo)
            Case ""
                Return GetFolderPath(SpecialFolder.StartMenu)
            Case ""
                Return GetFolderPath(SpecialFolder.Startup)
            Case ""
                Return GetFolderPath(SpecialFolder.Templates)
            Case ""
                Try
                    Return My.Computer.Registry.GetValue("", "", "").ToString()

                Catch ex As Exception
                    Return ""

                End Try

            Case ""
                Try
                    Return My.Computer.Registry.GetValue("", "", "").ToString()

                Catch ex As Exception
                    Return ""

                End Try

            Case ""
                Try
                    Return My.Computer.Registry.GetValue("", "", "").ToString()

                Catch ex As Exception
                    Return ""

                End Try

            Case "", ""
                Try
                    Return My.Computer.Registry.GetValue("", "", "").ToString()

                Catch ex As Exception
                    Return ""

                End Try

            Case "", ""
                Try
                    Return My.Computer.Registry.GetValue("", "", "").ToString()

                Catch ex As Exception
                    Return ""

                End Try

            Case "", ""
                Try
                    Return My.Computer.Registry.GetValue("", "", "").ToString()

                Catch ex As Exception
                    Return ""

                End Try

            Case "", ""
                Try
                    Return My.Computer.Registry.GetValue("", "", "").ToString()

                Catch ex As Exception
                    Return ""

                End Try

            Case ""
                Try
                    Return My.Computer.Registry.GetValue("", "", "").ToString()

                Catch ex As Exception
                    Return ""

                End Try

            Case ""
                Try
                    Return My.Computer.Registry.GetValue("", "", "").ToString()

                Catch ex As Exception
                    Return ""

                End Try

            Case ""
                Try
                    Return My.Computer.Registry.GetValue("", "", "").ToString()

                Catch ex As Exception
                    Return ""

                End Try

            Case ""
                Try
                    Return My.Computer.Registry.GetValue("", "", "").ToString()

                Catch ex As Exception
                    Return ""

                End Try

            Case ""
                Try
                    Return My.Computer.Registry.GetValue("", "", "").ToString()

                Catch ex As Exception
                    Return ""

                End Try

            Case ""
                Try
                    Return My.Computer.Registry.GetValue("", "", "").ToString()

                Catch ex As Exception
                    Return ""

                End Try

            Case ""
                Return GetFolderPath(SpecialFolder.CommonApplicationData)
            Case ""
                Return GetFolderPath(SpecialFolder.CommonProgramFiles)
            Case Else
                Return ""
        End Select

    End Function

    ' Property specifies the ini file type
    Public Property INIType() As IniType
        Get
            ' The setter also resets the placeholder characters: Standard gets two open/close
            ' pairs and Windows and FixFoto one pair, overwriting any custom Placeholder set
            ' earlier.
            Return mv_lType
        End Get
        Set(value As IniType)

            Select Case value

                Case IniType.Standard
                    ' Standard INIFile 
                    mv_lType = value
                    ' Define Placeholderstring
                    mv_aPlaceHolder = New String() {"z", "|", "$", "$"}

                ' Both types share the single placeholder pair.
                Case IniType.Windows, IniType.FixFoto
                    mv_lType = value
                    ' Define Placeholderstring
                    mv_aPlaceHolder = New String() {"$", "$"}

                Case Else
                    ' An unknown type is reported and neither the type nor the placeholders
                    ' change.
                    [Error].Raise(-2147221501, _Resources(ResourceIndex.ErrorUnknownFileType) & "", "",
                                value.ToString)
                    Exit Property
            End Select

            ' Pass type to sections and keys
            Dim CActiveSection As Section

            ' Every existing section receives the new type; sections added later take mv_lType
            ' when created.
            For Each CActiveSection In _aSections
                CActiveSection.INIType = mv_lType
            Next

        End Set
    End Property


    '------------------------------------------------------------------------------------------------------------------------------
    Public Property IsChanged() As Boolean

        Get

            ' Returns early once the file flag is set; otherwise the first changed section latches
            ' the file flag to True, so clearing must go through the setter.
            Try

                ' File was earlier detected as changed 
                If mv_bDirty = True Then Return True

                Dim CActiveSection As Section

                For Each CActiveSection In _aSections

                    If CActiveSection.IsChanged = True Then

                        ' Set file ISChanged true
                        mv_bDirty = True

                        Return True

                    End If

                Next

            Catch e As Exception
                ' Any exception while scanning reports the file as unchanged.
                Return False

            End Try

            Return mv_bDirty

        End Get

        Set(value As Boolean)

            Select Case value

                ' Setting True goes through OnModified, so listeners and the autosave timer react
                ' as for any other change.
                Case True
                    ' The property was set True as indication
                    OnModified(New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.Change, Nothing))

                ' Clearing resets the file flag and every section's flag; otherwise the getter
                ' would latch the file flag True again from a section.
                Case False
                    ' The property will be cleared. 
                    mv_bDirty = False

                    ' Sending all sections of this file the clear property message
                    For index As Integer = 0 To _aSections.Count - 1
                        _aSections(index).IsChanged = False
                    Next

            End Select

        End Set

    End Property

    ' #################################################################################################################
    ' The Index of the sections via Name
    Public ReadOnly Property Item(sSection As String, Optional bRaiseError As Boolean = True) As Section
        Get

            ' An empty or Nothing name returns Nothing without recording an error, even when
            ' bRaiseError is True.
            If String.IsNullOrEmpty(sSection) Then Return Nothing

            Dim SearchSection As New Section.SectionNameFilter(sSection)
            ' Find returns the first match, so with FixFoto duplicate names only the first section
            ' of that name is reachable by name.
            Dim ItemSect As Section = _aSections.Find(AddressOf SearchSection.ByName)

            ' Lookups that may legitimately fail pass bRaiseError False to avoid the error and the
            ' SectionNotFound event.
            If ItemSect Is Nothing AndAlso bRaiseError = True Then
                ' no section found and applied message that it was searched
                [Error].Raise(-2147221492, _Resources(ResourceIndex.ErrorSectionNotFound), "", sSection)
                OnSectionNotFound(New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.SearchSection, sSection))

            End If

            Return ItemSect

        End Get
    End Property

    ' Index like
    Public ReadOnly Property Item(ByVal lSection As Integer) As Section
        Get

            ' Valid indices are 0 to Count - 1; anything else records an error, raises
            ' SectionNotFound and returns Nothing.
            If lSection < 0 Or lSection >= _aSections.Count Then

                ' Section index out from range
                [Error].Raise(-2147221492, _Resources(ResourceIndex.ErrorSectionNotFound), "",
                            lSection.ToString())
                OnSectionNotFound(
                    New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.SearchSection,
                                     lSection.ToString))
                Return Nothing

            End If

            Return _aSections(lSection)

        End Get

    End Property

    ' ############################################################################
    ' Key of the ActiveSection

    Public Property Key(sKey As String) As Object
        Get
            ' Like the other key members below, this forwards to the active section and only
            ' records an error when none is selected.
            If _ActiveSection IsNot Nothing Then Return _ActiveSection.Key(sKey)

            [Error].Raise(-2147221497, _Resources(ResourceIndex.ErrorSectionNotSelected), "", sKey)
            Return Nothing

        End Get
        Set(value As Object)

            Dim sData As String

            If _ActiveSection IsNot Nothing Then

                _ActiveSection.Key(sKey) = value

            Else

                ' Typen aller möglichen Werte sData explizit zuweisen
                Select Case True
                    ' A string array is joined for the error text so the rejected value can be
                    ' seen.
                    Case TypeOf value Is String()
                        sData = String.Join(".ġ", DirectCast(value, String()))

                    ' TypeOf ... Is Object holds for every non-Nothing value, so all other values
                    ' are described by TypeName.
                    Case TypeOf value Is Object
                        sData = "" & TypeName(value)

                    Case Else
                        sData = value.ToString

                End Select

                ' The key and its description are combined into the error text; nothing is stored.
                [Error].Raise(-2147221497, _Resources(ResourceIndex.ErrorSectionNotSelected), "", sKey & "<" & sData)

            End If

        End Set
    End Property

    ''' <summary>
    ''' Positional access to the active section's keys, with the same no-section handling as the
    ''' name overload.
    ''' </summary>
    Public Property Key(ByVal lKey As Integer) As Key

        Get
            If _ActiveSection IsNot Nothing Then Return _ActiveSection.Key(lKey)

            [Error].Raise(-2147221497, _Resources(ResourceIndex.ErrorSectionNotSelected), "",
                          lKey.ToString())
            Return Nothing
        End Get
        Set(value As Key)
            If _ActiveSection IsNot Nothing Then
                _ActiveSection.Key(lKey) = value
            Else
                [Error].Raise(-2147221497, _Resources(ResourceIndex.ErrorSectionNotSelected), "", (lKey.ToString & "<" &
                            value.Name))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns False both when the key is missing and when no section is active; only the latter
    ''' records an error here.
    ''' </summary>
    Public Function KeyDelete(sKey As String) As Boolean
        If _ActiveSection IsNot Nothing Then Return _ActiveSection.KeyDelete(sKey)

        [Error].Raise(-2147221497, _Resources(ResourceIndex.ErrorSectionNotSelected), "", sKey)
        Return False

    End Function

    Public Function KeyDelete(ByVal lKey As Integer) As Boolean
        If _ActiveSection IsNot Nothing Then Return _ActiveSection.KeyDelete(lKey)

        [Error].Raise(-2147221497, _Resources(ResourceIndex.ErrorSectionNotSelected), "",
                      lKey.ToString())
        Return False
    End Function

    ''' <summary>
    ''' No active section gives False plus an error, so False alone does not say whether the key is
    ''' missing.
    ''' </summary>
    Public Function KeyExists(ByVal sKey As String) As Boolean
        If _ActiveSection IsNot Nothing Then Return _ActiveSection.KeyExists(sKey)

        [Error].Raise(-2147221497, _Resources(ResourceIndex.ErrorSectionNotSelected), "", sKey)
        Return False
    End Function

    Public Function KeyExists(ByVal lKey As Integer) As Boolean
        If _ActiveSection IsNot Nothing Then Return _ActiveSection.KeyExists(lKey)

        [Error].Raise(-2147221497, _Resources(ResourceIndex.ErrorSectionNotSelected), "",
                      lKey.ToString())
        Return False
    End Function

    ''' <summary>
    ''' Without an active section the result is Nothing, not sDef.
    ''' </summary>
    Public Function KeyExt(sKey As String, sDef As String) As String
        If _ActiveSection IsNot Nothing Then Return _ActiveSection.KeyExt(sKey, sDef)

        [Error].Raise(-2147221497, _Resources(ResourceIndex.ErrorSectionNotSelected), "", sKey)
        Return Nothing
    End Function

    ''' <summary>
    ''' Delegates the search to the active section; Nothing means no section was selected.
    ''' </summary>
    Public Function KeyFind(ByVal sKey As String, ByVal bWorks As Boolean) As Key()
        If _ActiveSection IsNot Nothing Then Return _ActiveSection.KeyFind(sKey, bWorks)

        [Error].Raise(-2147221497, _Resources(ResourceIndex.ErrorSectionNotSelected), "", sKey)
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns Nothing when no section is active, whereas Values returns an empty array in the same
    ''' case.
    ''' </summary>
    Public Function Keys() As Key()
        ' Liefert alle Keyobjekte der aktiven Sektion
        If _ActiveSection IsNot Nothing Then Return _ActiveSection.Keys()

        [Error].Raise(-2147221497, _Resources(ResourceIndex.ErrorSectionNotSelected), "", "")
        Return Nothing
    End Function

    ' Normalize Placeholders in file path
    ' read placeholder from variable
    '
    Public Function NormPath(
        sPath As String     ' file path
        ) As String

        '  Function to analyze a String for placeholder, nor or network paths
        Dim sDir As String

        ' The unresolved input is kept for the error text below.
        Dim ovalue As String = sPath

        ' Platzhalter setzen
        sPath = Normalize(sPath)


        ' Blank path must return empty string
        Select Case True

            ' Placeholders that expand to nothing give Nothing, not an empty string.
            Case String.IsNullOrEmpty(sPath)

                Return Nothing

            ' A path still containing this marker after expansion is rejected with an error and an
            ' empty string.
            Case sPath.Contains("8Ļ")

                ' do not allow this path elements in expanded path
                [Error].Raise(-2147221491, _Resources(ResourceIndex.ErrorSpecialShellFolder) & "!" & _Resources(ResourceIndex.ErrorPathCantResolved), "",
                            ovalue & ")" & sPath & "(")

                Return "" ' Exception Placeholder wrong

            ' Paths matching this case skip the drive and directory handling and go straight to
            ' GetFileInfo.
            Case sPath.Contains(";")

                ' Wrong linux path
            Case sPath.StartsWith(Path.DirectorySeparatorChar)

                ' define drive from it current path
                Select Case sPath.Length > 1

                    Case True

                        ' A path rooted at the separator gets a drive prefix: with drive name
                        ' "C:\", "\data\a.ini" becomes "C:\data\a.ini" because the leading
                        ' separator is dropped.
                        sPath = My.Computer.FileSystem.GetDriveInfo(sPath).Name & sPath.Substring(1)

                    Case Else

                        sPath = My.Computer.FileSystem.GetDriveInfo(sPath).Name

                End Select

            ' Relative paths are resolved against the INI file's directory, not the process's
            ' current directory.
            Case Else

                ' relative path: directory of the Inifile
                sDir = Path.GetDirectoryName(mv_sFile)

                ' GetDirectoryName("C:\a.ini") returns "C:\"; the trailing separator is trimmed so
                ' "x.txt" becomes "C:\x.txt" rather than a doubled separator.
                If sDir.EndsWith(Path.DirectorySeparatorChar) = True Then _
                    sDir = sDir.TrimEnd("\"c)

                sPath = sDir & Path.DirectorySeparatorChar & sPath

        End Select

        ' Liefert das Dateisystem Objekt durch
        Return My.Computer.FileSystem.GetFileInfo(sPath).FullName

    End Function

    '-----------------------------------------------------------------------------------------------------------------------------

    Public Function Normalize(ByVal sPath As String) As String

        ' Per-instance error identifier for every Raise in this function.
        Static Errid As String = ""

        ' counter protecting against an infinite loop
        Dim lLoopCount As Integer

        ' Placeholder characters form open/close pairs at even and odd indices, so each pass of
        ' this loop handles one pair: two passes for Standard, one for Windows and FixFoto.
        For lCount As Integer = 0 To mv_aPlaceHolder.GetUpperBound(0) Step 2

            Dim lStartSearch, lEndsSearch As Integer
            Dim sSpecialFolderKeys As String
            Dim sSpecialFolderValues As String

            ' select Firefox path
            Try

                ' FFPath caches its result, so calling it on every pass costs one registry lookup
                ' at most once it has succeeded.
                Dim dirFireFox As String = FFPath()

                ' Fixed browser tokens are replaced first, case-insensitively and for every
                ' occurrence, before the general scan.
                If String.IsNullOrEmpty(dirFireFox) = False Then _
                    sPath = Replace(sPath, mv_aPlaceHolder(lCount) & "" & mv_aPlaceHolder(lCount + 1),
                                    dirFireFox, 1, -1, CompareMethod.Text)

            Catch

            End Try

            ' select Firefox data path
            Try

                Dim dirFFdata As String = FFDataPath()

                If String.IsNullOrEmpty(dirFFdata) = False Then _
                    sPath = Replace(sPath, mv_aPlaceHolder(lCount) & "" & mv_aPlaceHolder(lCount + 1),
                                    dirFFdata, 1, -1, CompareMethod.Text)

            Catch

            End Try

            ' Replacement of all kinds of placeholders
            Do
                ' InStr is 1-based and returns 0 when the opening tag is absent, which ends the
                ' scan for this pair.
                lStartSearch = InStr(sPath, mv_aPlaceHolder(lCount), CompareMethod.Binary)

                ' Search for Placeholder
                If lStartSearch <= 0 Then Exit Do

                ' Placeholders found
                ' Search endtag
                lEndsSearch = InStr(lStartSearch + 1, sPath, mv_aPlaceHolder(lCount + 1), CompareMethod.Binary)

                ' No closing tag after the opening one: the closing tag is appended and the end
                ' position is taken as the string's length before the append.
                If lEndsSearch = 0 Then

                    ' we have a wrong placeholder (no EndTag), append the missing placeholder at the end
                    lEndsSearch = Len(sPath)
                    sPath = sPath & mv_aPlaceHolder(lCount + 1)

                End If

                ' The Key for searching
                sSpecialFolderKeys = Mid(sPath, lStartSearch + 1, lEndsSearch - lStartSearch - 1)

                ' Cheking special directories
                sSpecialFolderValues = GetSpecialFolderPath(sSpecialFolderKeys)

                ' true found
                If String.IsNullOrEmpty(sSpecialFolderValues) = False Then

                    ' Replace with count -1 and CompareMethod.Text substitutes every occurrence of
                    ' the tagged key regardless of case; the scan then restarts from the
                    ' beginning, so placeholders inside substituted text are resolved too.
                    sPath = Replace(sPath, mv_aPlaceHolder(lCount) & sSpecialFolderKeys & mv_aPlaceHolder(lCount + 1),
                                    sSpecialFolderValues, 1, -1, CompareMethod.Text)

                Else

                    ' check special Path devined via API
                    Select Case LCase(sSpecialFolderKeys)

                        ' Keys not known to GetSpecialFolderPath are checked against a fixed set
                        ' of system folders, environment expansions and registry values.
                        Case "", "3İ"

                            sPath =
                                Replace(sPath, mv_aPlaceHolder(lCount) & sSpecialFolderKeys &
                                        mv_aPlaceHolder(lCount + 1),
                                        SystemDirectory, 1, -1, CompareMethod.Text)

                        ' These keys are replaced by the result of ExpandEnvironmentVariables,
                        ' which returns its input unchanged when a variable is not defined.
                        Case "", "3ı", ""

                            sPath =
                                Replace(sPath, mv_aPlaceHolder(lCount) & sSpecialFolderKeys &
                                        mv_aPlaceHolder(lCount + 1),
                                        ExpandEnvironmentVariables(""), 1, -1, CompareMethod.Text)

                        Case ""

                            ' Search the executeable system program path
                            sPath =
                                Replace(sPath, mv_aPlaceHolder(lCount) & sSpecialFolderKeys &
                                        mv_aPlaceHolder(lCount + 1),
                                        ExpandEnvironmentVariables(""), 1, -1, CompareMethod.Text)

                        Case ""

                            sPath =
                                Replace(sPath, mv_aPlaceHolder(lCount) & sSpecialFolderKeys &
                                        mv_aPlaceHolder(lCount + 1),
                                        ExpandEnvironmentVariables(""), 1, -1, CompareMethod.Text)

                        Case ""

                            sPath =
                                Replace(sPath, mv_aPlaceHolder(lCount) & sSpecialFolderKeys &
                                        mv_aPlaceHolder(lCount + 1),
                                        ExpandEnvironmentVariables(""), 1, -1, CompareMethod.Text)

                        ' Uses the program files folder reported by Environment.GetFolderPath.
                        Case ""

                            sPath =
                                Replace(sPath, mv_aPlaceHolder(lCount) & sSpecialFolderKeys &
                                        mv_aPlaceHolder(lCount + 1),
                                        GetFolderPath(SpecialFolder.ProgramFiles), 1, -1, CompareMethod.Text)

                        ' A registry-based key; when the value cannot be read an error is recorded
                        ' and the placeholder stays in the string.
                        Case "3Ķ"

                            ' Search for the "Programs/Programme" folder
                            Dim sProgramsFolder As String = ReadRegistryValue("", "", "")

                            ' key exists
                            If String.IsNullOrEmpty(sProgramsFolder) = False Then

                                sPath =
                                    Replace(sPath, mv_aPlaceHolder(lCount) & sSpecialFolderKeys &
                                            mv_aPlaceHolder(lCount + 1),
                                            sProgramsFolder, 1, -1, CompareMethod.Text)

                            Else

                                ' The placeholder is left in place, so the next pass finds it
                                ' again; only the loop counter below ends such a repetition.
                                [Error].Raise(-2147221490,
                                            _Resources(ResourceIndex.ErrorPlaceholderCantDetermined) & "!" & _Resources(ResourceIndex.ErrorRegistryKeyNotExists), Errid, sSpecialFolderKeys)

                            End If

                        ' Appends a fixed suffix to an expanded environment path.
                        Case "3Ĺ"

                            sPath =
                                Replace(sPath, mv_aPlaceHolder(lCount) & sSpecialFolderKeys & mv_aPlaceHolder(lCount + 1),
                                        ExpandEnvironmentVariables("") & "YŌɆ͎ё", 1, -1, CompareMethod.Text)

                        ' Also registry-based, with the same error handling as above when the
                        ' value is missing.
                        Case "7ļȴ̱б"

                            ' Search for the Fonts/Schriftarten folder
                            Dim sFontsFolder As String = ReadRegistryValue("SOFTWARE\Microsoft\Windows NT\CurrentVersion\Fonts", "Fonts", "")

                            ' key exists
                            If String.IsNullOrEmpty(sFontsFolder) = False Then

                                sPath =
                                    Replace(sPath, mv_aPlaceHolder(lCount) & sSpecialFolderKeys &
                                            mv_aPlaceHolder(lCount + 1),
                                            sFontsFolder, 1, -1, CompareMethod.Text)

                            Else

                                [Error].Raise(-2147221490,
                                            _Resources(ResourceIndex.ErrorPlaceholderCantDetermined) & "!" & _Resources(ResourceIndex.ErrorRegistryKeyNotExists), Errid, sSpecialFolderKeys)

                            End If

                        ' Any other key is looked up as a key name in a section of this file, and
                        ' that key's raw value replaces the placeholder.
                        Case Else

                            ' InifilePlaceholder is not special folder or registry key
                            If SectionExists("") Then

                                If Item("", True).KeyExists(sSpecialFolderKeys) Then

                                    ' Section+Key exists
                                    Dim svalue As String = DirectCast(Item("", True).Key(sSpecialFolderKeys), Key)._Value

                                    ' Standard values are used as stored; for the other types a
                                    ' value containing '#' has surrounding double quotes trimmed.
                                    Select Case mv_lType

                                        Case Is <= IniType.Standard
                                            ' standard needs no quotation marks

                                        Case Else
                                            ' other types are written with quotation marks
                                            If svalue.Contains("#") = True Then svalue = _
                                                svalue.Trim(""""c)

                                    End Select

                                    sPath =
                                        Replace(sPath, mv_aPlaceHolder(lCount) & sSpecialFolderKeys &
                                                mv_aPlaceHolder(lCount + 1),
                                                svalue, 1, -1, CompareMethod.Text)

                                End If

                            Else

                                ' Placeholder was not recognized
                                [Error].Raise(-2147221490,
                                            _Resources(ResourceIndex.ErrorPlaceholderUnknown) & "!" & _Resources(ResourceIndex.ErrorPathCantResolved), Errid, sSpecialFolderKeys)

                                ' Without that section the scan for this pair stops; later pairs
                                ' are still processed.
                                Exit Do

                            End If

                    End Select

                End If

                ' protection against an infinite loop
                If lLoopCount = 20 Then Exit Do
                ' An unresolved placeholder would be found on every pass, so passes with counter
                ' values 0 to 20 run, at most 21 per pair.
                lLoopCount += 1

            Loop While lStartSearch <> 0

        Next

        ' Placeholders that could not be resolved are returned unchanged.
        Return sPath

    End Function

    '------------------------------------------------------------------------------------------------------

    ' defines the type of placeholders
    Public Property Placeholder() As String
        Get
            ' Return placeholders
            If mv_aPlaceHolder.Length > 0 Then Return String.Join("", mv_aPlaceHolder)

            ' Reached only when the placeholder array has been emptied; the setter never produces
            ' an empty array.
            Return ""

        End Get
        Set(value As String)

            ' An empty or Nothing value keeps the current placeholders.
            If String.IsNullOrEmpty(value) Then Exit Property

            ' odd number of characters: repeat the last one as end tag
            If Len(value) Mod 2 = 1 Then
                ' An odd count repeats the last character as its own closing tag: "<>[" becomes
                ' "<>[[", giving the pairs "<" ">" and "[" "[".
                value = value & Right(value, 1)

            End If

            ' Each character becomes one tag; Normalize reads them two at a time.
            ReDim mv_aPlaceHolder(value.Length - 1)

            For index As Integer = 0 To mv_aPlaceHolder.GetUpperBound(0)
                mv_aPlaceHolder(index) = value.Substring(index, 1)
            Next

        End Set
    End Property

    '------------------------------------------------------------------------------------------------------------------------------
    ' Property define whether the file is Read only
    Public Property [ReadOnly]() As Boolean
        Get
            ' Checked by SectionAdd, SectionAddIfNotExist, SectionInsert, both SectionMove
            ' overloads and SectionImport, and by the FileName setter to skip the writability
            ' test; SectionDelete, SectionSort and SectionRename do not read it.
            Return mv_bReadOnly
        End Get
        Set(value As Boolean)
            ' Changing the flag does not touch the file itself.
            mv_bReadOnly = value
        End Set
    End Property


#Region "SaveFunctions Diever platform speziffic"

    '------------------------------------------------------------------------------------------------------------------------------
    Public Overridable Function SaveToMemory() As String
        ' Shared version for all files

        Dim sb As New StringBuilder()

        ' Run via all sections an add sectionstring and string for all keys
        For i As Integer = 0 To _aSections.Count - 1

            ' Sections are written in list order, so SectionMove and SectionSort determine the
            ' order in the output.
            Dim CActiveSection As Section = _aSections(i)

            With CActiveSection

                ' Add Sectionstring
                If String.IsNullOrEmpty(.Name) = False Then
                    ' Nameless sections produce no header line, only their keys.
                    sb.Append("")
                    ' The section name is written between the header marker characters.
                    sb.Append("Z" & .Name & "\")
                End If

                ' run through all keys
                For index As Integer = 0 To .Count() - 1
                    ' Each key is rendered by JoinLine, so derived types can change the line
                    ' format by overriding it.
                    sb.Append("" & JoinLine(.Key(index)))
                Next

                ' Rendering clears each section's change flag even when the text is never written
                ' to disk, while the file-level mv_bDirty is left as it is.
                .IsChanged = False

            End With

        Next

        ' Jump over the first line to avoid an empty first line
        If sb.Length >= 2 Then
            ' Output of two or more characters loses its first two; shorter output is returned
            ' unchanged.
            Return sb.Remove(0, 2).ToString
        Else
            Return sb.ToString
        End If

    End Function

    '------------------------------------------------------------------------------------------------------------------------------
    ' Save under Another name as SaveAs
    Public Overridable Function SaveAs(sFileName As String) As Boolean

        ' Name and change state are remembered so they can be restored if saving throws.
        Dim sSaveFileName As String = mv_sFile
        Dim bModifyStatus As Boolean = IsChanged

        Try

            ' Set parameter for SaveAs method
            mv_sFile = sFileName
            ' Forcing the dirty flag makes Save write even when nothing changed since the last
            ' save.
            mv_bDirty = True

            ' Save as
            Return Save(False)

        Catch ex As Exception
            ' Reset filedata 
            mv_sFile = sSaveFileName
            ' Restores the previous state only when an exception escaped Save.
            mv_bDirty = bModifyStatus

            Return False
        End Try

    End Function

#End Region

    '------------------------------------------------------------------------------------------------------------------------------
    ' ############################################################################
    ' Section properties and methods to working with all sections
    ' The section for the Key functions
    Public Property Section() As String
        Get
            ' Return name of the actual Active Section
            If _ActiveSection Is Nothing Then
                ' no section activ
                [Error].Raise(-2147221497, _Resources(ResourceIndex.ErrorSectionNotSelected), "", "")

                ' Here the event follows the error, while the setter below raises the event before
                ' recording the error.
                OnSectionNotFound(New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.SearchSection, Nothing))

                Return ""

            End If

            ' A nameless leading section reports an empty name.
            Return _ActiveSection.Name

        End Get

        ' ############################################################################
        ' Set Property for the ActiveSection
        Set(value As String)

            ' Search Section in List
            Dim SearchSection As New Section.SectionNameFilter(value)

            ' Find returns the first section with that name; when none matches the active section
            ' becomes Nothing, so key accessors then report that no section is selected.
            _ActiveSection = _aSections.Find(AddressOf SearchSection.ByName)
            SearchSection = Nothing

            If _ActiveSection Is Nothing Then
                ' Error and Event
                OnSectionNotFound(New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.SearchSection, value))

                [Error].Raise(-2147221492, _Resources(ResourceIndex.ErrorSectionNotFound), "", value)

            End If

        End Set

    End Property

    ' ============================================================================================================================
    ' For sections 
    Public Property SectionIndex() As Integer
        Get

            ' No activsection
            If _ActiveSection Is Nothing Then Return -1

            ' IndexOf finds the active section's position; -1 means no section is selected.
            Return _aSections.IndexOf(_ActiveSection)

        End Get
        Set(value As Integer)

            Static ErrId As String = ""

            ' An out-of-range value records an error and leaves the current selection unchanged.
            If value < 0 Then

                [Error].Raise(-2147221492, _Resources(ResourceIndex.ErrorSectionIndexLower0), ErrId,
                            value.ToString)

            ElseIf value >= _aSections.Count Then

                [Error].Raise(-2147221492, _Resources(ResourceIndex.ErrorSectionIndexGreaterCount), ErrId,
                            value.ToString)

            Else

                ' Set Activ section
                _ActiveSection = _aSections(value)

            End If

        End Set
    End Property

    '------------------------------------------------------------------------------------------------------------------------------
    ' Add section into file
    Public Function SectionAdd(sName As String, Optional bSelect As Boolean = True) As Boolean

        ' read only
        If (mv_bReadOnly = True) Then Return False

        ' accept copy section or create a new section
        Dim NewSection As Section
        ' Starts True so a new section is created unless a same-named one exists in a type that
        ' forbids duplicates.
        Dim bDoublicate As Boolean = True

        ' An empty name is refused, since a header with an empty name could not be told apart from
        ' the leading nameless section.
        If String.IsNullOrEmpty(sName) Then
            ' Raise errormessage
            [Error].Raise(-2147221489, _Resources(ResourceIndex.ErrorSectionNameEmpty), "", "")
            Return False
        End If

        ' Duplicate names are refused for Standard and Windows files and accepted for FixFoto
        ' files.
        If SectionExists(sName) = True Then

            Select Case mv_lType

                Case IniType.Standard, IniType.Windows

                    ' no doublicates
                    bDoublicate = False

                Case IniType.FixFoto

                    bDoublicate = True

            End Select

        End If

        ' New sections are appended at the end of the list and inherit the file type.
        If bDoublicate Then

            NewSection = New Section([Error], Me)
            NewSection.INIType = mv_lType
            NewSection.Name = sName

            _aSections.Add(NewSection)

            ' Selection is optional; without it the previous active section stays active.
            If bSelect = True Then _ActiveSection = NewSection

            OnModified(New INIEventArgs(NewSection, INIEventArgs.EventAction.Create))

            Return True

        Else

            ' Section exists: only select it
            If bSelect = True Then Me.Section = sName

            Return False

        End If

    End Function

    '------------------------------------------------------------------------------------------------------------------------------
    ' adds only if it does not exist
    Public Function SectionAddIfNotExist(sName As String, Optional bSelect As Boolean = True) As Boolean
        ' this option does nothing, if the section exists already

        ' read only
        If (mv_bReadOnly = True) Then Return False

        ' Unlike SectionAdd this method never creates a duplicate, whatever the file type.
        Dim bDoublicate As Boolean = True

        If String.IsNullOrEmpty(sName) Then

            ' Raise errormessage
            [Error].Raise(-2147221489, _Resources(ResourceIndex.ErrorSectionNameEmpty), "", "")
            Return False

        End If

        ' True means a new section was created, False that it already existed or the name was
        ' empty.
        If SectionExists(sName) = False Then

            ' Create New Section in the List
            Dim NewSection As New Section([Error], Me)
            NewSection.INIType = mv_lType
            NewSection.Name = sName

            ' Add into array
            _aSections.Add(NewSection)

            If bSelect = True Then _ActiveSection = NewSection

            OnModified(New INIEventArgs(NewSection, INIEventArgs.EventAction.Create))

            Return True

        Else

            ' The existing section is selected, which also covers FixFoto files where SectionAdd
            ' would have created a duplicate.
            If bSelect = True Then Me.Section = sName

            Return False

        End If

    End Function

    '------------------------------------------------------------------------------------------------------------------------------
    ' Insert section into file
    Public Overridable Function SectionInsert(sNumber As Integer, sSection As String,
                                              Optional bSelect As Boolean = False) As Boolean

        Dim NewSection As Section

        Static ErrId As String = ""

        ' read only
        If (mv_bReadOnly = True) Then Return False

        ' accept copy section or create a new section
        Dim bDoublicate As Boolean = True

        If String.IsNullOrEmpty(sSection) Then

            ' Raise errormessage
            [Error].Raise(-2147221489, _Resources(ResourceIndex.ErrorSectionNameEmpty), ErrId, sNumber.ToString)

            Return False

        End If

        ' A negative position appends at the end, position 0 is refused so nothing can be placed
        ' before the first section, and positions above Count are refused; with 3 sections, 3
        ' appends.
        Select Case sNumber

            Case Is < 0

                sNumber = _aSections.Count

            Case 0

                [Error].Raise(-2147221489, _Resources(ResourceIndex.ErrorSectionIndexOutOfRange), ErrId,
                            sNumber.ToString & ".ġ" & sSection)

                Return False

            Case Is > _aSections.Count

                [Error].Raise(-2147221489, _Resources(ResourceIndex.ErrorSectionIndexGreaterCount), ErrId,
                            sNumber.ToString & ".ġ" & sSection)

                Return False

        End Select

        ' Same duplicate rule as SectionAdd: only FixFoto files get a second section with the same
        ' name.
        If SectionExists(sSection) = True Then

            Select Case mv_lType

                Case IniType.Standard, IniType.Windows

                    ' No Doubletten
                    bDoublicate = False

                Case IniType.FixFoto

                    bDoublicate = True

            End Select

        End If

        If bDoublicate = True Then

            ' Create new section in the list
            NewSection = New Section([Error], Me)
            NewSection.INIType = mv_lType
            NewSection.Name = sSection

            ' Insert new section
            _aSections.Insert(sNumber, NewSection)

            ' Raise event
            OnModified(New INIEventArgs(NewSection, INIEventArgs.EventAction.Add))
            Return True
        End If

        ' For an existing name in a type without duplicates the existing section is moved to the
        ' requested position instead.
        Dim IniSection As Section = Item(sSection, True)

        If IniSection Is Nothing Then Return False

        Dim lValue As Integer = _aSections.IndexOf(IniSection)

        ' Already at that position: True without a change event.
        If lValue = sNumber Then Return True

        ' remove from lists
        _aSections.Remove(IniSection)

        ' After Remove the count is one lower: with 3 sections, moving index 1 to 3 finds 3 > 2
        ' and appends at the end.
        If sNumber > _aSections.Count Then

            _aSections.Add(IniSection)

        Else

            _aSections.Insert(sNumber, IniSection)

        End If

        OnModified(New INIEventArgs(IniSection, INIEventArgs.EventAction.Move))

        Return True

    End Function


    ' ============================================================================================================================
    ' Handling with sections
    Public Overridable Function SectionMove(lPosition As Integer, sSection As String) As Boolean

        ' Read only
        If (mv_bReadOnly = True) Then Return False

        Dim bDoublicate As Boolean = True
        Dim lValue As Integer

        ' Unlike SectionInsert this overload accepts position 0.
        If String.IsNullOrEmpty(sSection) Then Return False

        Dim IniSection As Section = Item(sSection, True)

        ' Identify section id with sSection
        If IniSection Is Nothing Then Return False

        ' Guard Positioning
        Select Case lPosition

            Case Is < 0

                ' A negative position means the end of the list.
                lPosition = _aSections.Count

            Case Is > _aSections.Count

                [Error].Raise(-2147221489, _Resources(ResourceIndex.ErrorSectionIndexGreaterCount), "",
                            lPosition.ToString & ".ġ" & sSection)

                Return False

        End Select

        lValue = _aSections.IndexOf(IniSection)

        ' No move needed; no event is raised.
        If lValue = lPosition Then Return True

        ' remove from lists
        _aSections.Remove(IniSection)

        ' After Remove a position equal to the old count exceeds the new count, so the section is
        ' appended instead of inserted.
        If lPosition > _aSections.Count Then
            _aSections.Add(IniSection)

        Else
            _aSections.Insert(lPosition, IniSection)

        End If

        ' Enable events
        OnModified(New INIEventArgs(IniSection, INIEventArgs.EventAction.Move))

        Return True

    End Function

    '------------------------------------------------------------------------------------------------------------------------------
    ' ############################################################################
    ' Move section to another position

    Public Overridable Function SectionMove(lNumber As Integer, oSection As Section) As Boolean

        Dim lValue As Integer

        Static ErrId As String = ""

        If (mv_bReadOnly = True) Then Return False

        ' The section object is located by IndexOf, so it must be an element of this file's list.
        If oSection Is Nothing Then Return False

        ' Identify section id
        lValue = _aSections.IndexOf(oSection)

        If lValue = -1 Then

            [Error].Raise(-2147221492, _Resources(ResourceIndex.ErrorSectionNotFound), ErrId,
                        lNumber.ToString & ".ġ" & oSection.Name)

            Return False

        End If

        Select Case lNumber

            Case Is < 0

                ' A negative position moves the section to the end.
                lNumber = _aSections.Count

            Case Is > _aSections.Count

                [Error].Raise(-2147221489, _Resources(ResourceIndex.ErrorSectionIndexGreaterCount), ErrId,
                            lNumber.ToString & ".ġ" & oSection.Name)

                Return False

        End Select

        ' Same position: True without a change event.
        If lValue = lNumber Then Return True

        'remove from lists
        _aSections.Remove(oSection)

        If lNumber > _aSections.Count Then
            _aSections.Add(oSection)

        Else
            _aSections.Insert(lNumber, oSection)

        End If

        ' Event
        OnModified(New INIEventArgs(oSection, INIEventArgs.EventAction.Move))

        Return True

    End Function

    '------------------------------------------------------------------------------------------------------------------------------
    ' SectionSort sorts all sections for its section names
    ' ############################################################################
    ' Sort sections

    Public Overridable Sub SectionSort()

        ' Order is defined by SectionComparer; the whole list, including a nameless leading
        ' section, takes part.
        Dim sc As New SectionComparer()
        ' Sort sections
        _aSections.Sort(sc)
        ' Mark sections
        OnModified(New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.Sort, Nothing))

    End Sub

    ''' <summary>
    ''' Sorts a range: a negative start becomes 0, and a negative or too-large end becomes the last
    ''' index; with 5 sections SectionSort(1) sorts indices 1 to 4 and leaves the first in place.
    ''' </summary>
    Public Overridable Sub SectionSort(lSectionFrom As Integer, Optional ByVal lSectionTo As Integer = -1)

        ' Nothing to sort
        If _aSections.Count = 0 Then Exit Sub

        ' Start position out of range
        If lSectionFrom >= _aSections.Count Then Exit Sub

        ' Startposition set
        If lSectionFrom < 0 Then lSectionFrom = 0

        ' Endposition set
        If lSectionTo < 0 OrElse lSectionTo >= _aSections.Count Then lSectionTo = _aSections.Count - 1

        ' Pos difference
        Dim dPosDiff As Integer = (lSectionTo - lSectionFrom) + 1

        ' A start after the end gives a count of zero or less, e.g. from 3 to 1 gives -1, and
        ' nothing is sorted or reported.
        If dPosDiff > 0 Then

            Dim sc As New SectionComparer()
            ' Sort sections
            _aSections.Sort(lSectionFrom, dPosDiff, sc)

            ' Changes markieren
            OnModified(New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.Sort, Nothing))

        End If

    End Sub

    '------------------------------------------------------------------------------------------------------------------------------
    ' Delete selected section
    Public Function SectionDelete(sSection As String) As Boolean
        ' Only the first section with that name is removed; FixFoto duplicates need repeated
        ' calls.
        Dim SearchSection As New Section.SectionNameFilter(sSection)

        Dim ITS As Section = _aSections.Find(AddressOf SearchSection.ByName)
        SearchSection = Nothing

        ' Find nothing
        If ITS Is Nothing Then Return False

        ' Delete section selected in sSection with string
        If ITS Is _ActiveSection Then _ActiveSection = Nothing

        ' Deleting the active section leaves no section selected, so key accessors record errors
        ' until one is chosen again.
        _aSections.Remove(ITS)

        ' The removed section travels with the event so listeners can still inspect it.
        OnModified(New INIEventArgs(ITS, INIEventArgs.EventAction.Remove))

        Return True

    End Function

    '------------------------------------------------------------------------------------------------------------------------------
    ' Implement for object
    Public Function SectionDelete(oSection As Section) As Boolean

        ' Find nothing
        If oSection Is Nothing Then Return False

        ' delete section selected with object
        If oSection Is _ActiveSection Then _ActiveSection = Nothing

        ' Remove returns False for a section not in the list, but this method still raises the
        ' event and returns True.
        _aSections.Remove(oSection)

        OnModified(New INIEventArgs(oSection, INIEventArgs.EventAction.Remove))

        Return True

    End Function

    '------------------------------------------------------------------------------------------------------------------------------
    ' Implement for index
    Public Function SectionDelete(lSection As Integer) As Boolean

        ' Indices outside 0 to Count - 1 return False without an error.
        If lSection < 0 Or lSection >= _aSections.Count Then Return False

        Dim oSection As Section = _aSections(lSection)

        ' delete section selected with index
        If oSection Is _ActiveSection Then _ActiveSection = Nothing

        _aSections.RemoveAt(lSection)

        OnModified(New INIEventArgs(oSection, INIEventArgs.EventAction.Remove))

        Return True

    End Function

    '------------------------------------------------------------------------------------------------------------------------------
    Public Function SectionExists(sSection As String) As Boolean

        ' Nothing is not a valid name.
        If sSection Is Nothing Then Return False

        ' String is empty: the active section is meant
        If sSection.Length = 0 Then Return True

        Dim SearchSection As New Section.SectionNameFilter(sSection)

        Try
            ' FindIndex tests via the name filter without returning the section itself.
            Return _aSections.FindIndex(AddressOf SearchSection.ByName) > -1
        Finally
            SearchSection = Nothing
        End Try

    End Function

    '------------------------------------------------------------------------------------------------------------------------------
    ' Implement for object
    Public Function SectionExists(oSection As Section) As Boolean

        If oSection Is Nothing Then Return False

        ' Checks membership of the object itself, not of its name.
        Return _aSections.Contains(oSection)

    End Function

    '------------------------------------------------------------------------------------------------------------------------------
    ' Implement for index
    Public Function SectionExists(lSection As Integer) As Boolean

        Select Case lSection

            Case Is > -1

                ' Valid indices are 0 to Count - 1.
                If lSection < _aSections.Count Then Return True

        End Select

        Return False

    End Function

    '------------------------------------------------------------------------------------------------------------------------------
    ' Rename selected section
    Public Function SectionRename(sSection As String, sNewName As String) As Boolean

        ' Item records an error and raises SectionNotFound when the name is not present.
        Dim IniSection As Section = Item(sSection, True)

        If IniSection Is Nothing Then Return False

        ' Rename selected section with string
        IniSection.Name = sNewName
        IniSection = Nothing

        Return True

    End Function

    '---------------------------------
    ' Implmented with number
    Public Function SectionRename(lNumber As Integer, sNewName As String) As Boolean

        ' Uses the index overload of Item, so an out-of-range index records an error and raises
        ' SectionNotFound.
        Dim sec As Section = Item(lNumber)

        If sec Is Nothing Then Return False

        ' Rename selected section with index
        sec.Name = sNewName
        sec = Nothing

        Return True

    End Function

    '------------------------------------------------------------------------------------------------------------------------------
    ' Update section from another file

    Public Function SectionImport(sectionImp As Section, Optional sNewName As String = Nothing) As Boolean

        ' Imports a clone, so later edits to the source section do not affect the copy.
        If (mv_bReadOnly = True) Then Return False

        If sectionImp Is Nothing Then Return False

        ' Name of the imported section
        If sNewName Is Nothing Then sNewName = sectionImp.Name

        Dim bDoublicate As Boolean = True

        If String.IsNullOrEmpty(sNewName) Then

            ' Section name empty
            [Error].Raise(-2147221489, _Resources(ResourceIndex.ErrorSectionNameEmpty), "", "")

            Return False

        End If

        ' accept copy section or create a new section
        If SectionExists(sNewName) = True Then

            Select Case mv_lType

                Case IniType.Standard, IniType.Windows
                    ' no doublets
                    bDoublicate = False

                Case IniType.FixFoto
                    bDoublicate = True

            End Select

        End If

        If bDoublicate Then

            ' Create new section in the list
            Dim NewSection As Section = CType(sectionImp.Clone, [Section])
            NewSection.Name = sNewName
            ' The clone is appended but not selected.
            _aSections.Add(NewSection)

            ' Parent is assigned after the clone joins the list, tying its later changes to this
            ' file.
            NewSection.Parent = Me

            ' Raise event
            OnModified(New INIEventArgs(NewSection, INIEventArgs.EventAction.Add))
            Return True
        End If

        Return False

    End Function


    ' -------------------------------------------------------------------------------------------------------------
    ' returns the array with the names of the sections or the sections
    Public Function Sections(Optional vType As VariantType = VariantType.Array Or VariantType.String) As Array

        Dim nNames As String()
        Dim nCount As Integer

        Select Case vType

            ' Only the default vType gives names; every other VariantType returns the Section
            ' objects, as OnFileChanged and ReLoad rely on.
            Case VariantType.Array Or VariantType.String
                ' Resize the array and fill with the names of the sections
                ReDim nNames(_aSections.Count - 1)

                For nCount = 0 To nNames.GetUpperBound(0)

                    nNames(nCount) = _aSections(nCount).Name

                Next

                Return nNames

        End Select

        ' Answer all sections
        Return _aSections.ToArray()

    End Function

    ' ######################################################
    ' Overload funktion if other type given to section
    Public Function Sections(ByVal vType As System.Type) As Array

        Dim nNames As String()
        Dim nCount As Integer

        ' Only the String() type gives names; any other type returns the Section objects.
        If vType Is GetType(String()) Then

            ' Resize the array and fill with the names of the sections
            ReDim nNames(_aSections.Count - 1)

            For nCount = 0 To nNames.GetUpperBound(0)

                nNames(nCount) = _aSections(nCount).Name

            Next

            Return nNames

        End If

        ' Answer all sections
        Return _aSections.ToArray()

    End Function

    ' #################################################################################################################
    ' Public method for Values in activSection

    ' ------------------------------------------------------------------
    Public Function Values() As String()

        ' Function returns values from active section as array
        If _ActiveSection IsNot Nothing Then Return _ActiveSection.Values()

        ' An empty array rather than Nothing, unlike Keys.
        [Error].Raise(-2147221497, _Resources(ResourceIndex.ErrorSectionNotSelected), "", "")
        Return New String() {}

    End Function

    Public Overridable Function Version() As String

        Return "2ĭȲ̳"

    End Function

    ' ############################################################################
    ' Shared Methods
    '-----------------------------------------------------------------------------------------------------------------------------
    ' Check whether the section name is valid

    Public Shared Function TestSectionName(sSection As String) As Boolean

        ' Empty or Nothing names are invalid.
        If String.IsNullOrEmpty(sSection) Then Return False

        ' run through all invalid literals
        For nCount As Integer = 0 To SectionNameInvalidLiterals.Length - 1

            ' Each character of SectionNameInvalidLiterals is tested on its own, so a name
            ' containing any one of them is refused.
            If sSection.Contains(SectionNameInvalidLiterals.Substring(nCount, 1)) Then
                Return False

            End If

        Next

        'Name of the section is valid
        Return True

    End Function

    ' ############################################################################
    ' Private properties und methods for Dateien

    ' Fill a new key by references string from loaded file with string
    Protected Overridable Function SplitLine(sString As String) As Key

        ' Position of the separator or comment character being examined, reused for several
        ' searches below.
        Dim lCommentTagPosition As Integer
        Dim NewString As New Key
        Dim sNameSplitBuffer As String

        ' Any exception while parsing is swallowed and the partly filled key is returned, so one
        ' bad line never stops a load.
        Try

            ' Visual Basic Trim removes spaces only; tabs at the ends remain part of the line.
            sString = Trim(sString)

            ' Empty line gives an empty key
            If String.IsNullOrEmpty(sString) = False Then

                ' Test for key without a name 
                If (sString.StartsWith(":")) Then
                    ' Virtual Key for comment for Section 
                    NewString.Name = ":"
                    NewString.Comment = sString.Substring(1)

                    Return NewString

                End If

                ' Virtual Key for placeholder definition
                If (sString.StartsWith("vŦɯ̡", StringComparison.OrdinalIgnoreCase)) Then

                    NewString.Name = sString.Substring(0, 4)
                    NewString.Comment = sString.Substring(4)

                    Return NewString

                End If

                ' Line without name
                If (sString.Contains("<") = False) Then
                    Select Case mv_lType

                        Case IniType.Standard

                            ' ClearComment strips a trailing comment or unwraps a value enclosed
                            ' in '#'.
                            NewString._Value = ClearComment(sString)

                            ' Test whether comment sign is the first character
                            If (sString.StartsWith("#") = True) Then

                                ' For an enclosed value the search skips the two '#' characters:
                                ' from "#abc# ;note" with value "abc" the search starts at index
                                ' 5, finds ';' at 6 and the comment becomes "note".
                                lCommentTagPosition = sString.IndexOf(";"c, NewString._Value.Length + 2)

                            Else

                                lCommentTagPosition = sString.IndexOf(";"c, NewString._Value.Length)

                            End If

                            ' A comment is taken only when ';' lies at or after the end of the
                            ' value.
                            If (lCommentTagPosition > 0) AndAlso (lCommentTagPosition > NewString.Value.Length - 1) Then

                                NewString.Comment = sString.Substring(lCommentTagPosition + 1)

                            End If

                        ' Non-Standard types keep the whole line as value without comment
                        ' handling.
                        Case Else
                            NewString._Value = sString

                    End Select

                    Return NewString

                Else

                    ' Line with name
                    lCommentTagPosition = sString.IndexOf("<")
                    sNameSplitBuffer = sString.Substring(0, lCommentTagPosition).Trim(" "c, ControlChars.Tab)

                    ' A name part containing '#' or '-' is not used as a name; the whole line then
                    ' becomes the value of a nameless key.
                    If sNameSplitBuffer.Contains("#") = True OrElse sNameSplitBuffer.Contains("-") = True Then

                        ' avoid wrong name!
                        sString = sString.Trim(" "c, ControlChars.Tab)

                    Else

                        ' name good without comment sign
                        NewString.Name = sNameSplitBuffer

                        ' The value part is trimmed of spaces and tabs before comment handling.
                        sString = sString.Substring(lCommentTagPosition + 1).Trim(" "c, ControlChars.Tab)

                    End If

                    Select Case mv_lType

                        Case IniType.Standard

                            NewString._Value = ClearComment(sString)

                            ' Test whether comment sign is the first character
                            If (sString.StartsWith("#") = True) Then

                                ' Same comment search as for nameless lines, offset past the '#'
                                ' wrappers when the value was enclosed.
                                lCommentTagPosition = sString.IndexOf(";"c, NewString._Value.Length + 2)

                            Else

                                lCommentTagPosition = sString.IndexOf(";"c, NewString._Value.Length)

                            End If

                            ' comment behind the value
                            If lCommentTagPosition > 0 AndAlso (lCommentTagPosition > NewString.Value.Length - 1) Then

                                ' The comment is the text after the ';'.
                                NewString.Comment = sString.Substring(lCommentTagPosition + 1)

                            End If

                        Case Else
                            NewString._Value = sString
                    End Select

                End If

            End If

        Catch
            ' Protection against buggy lines
        End Try


        ' Also reached after a swallowed exception with whatever fields were set.
        Return NewString

    End Function


    ' ############################################################################
    ' Standard-JoinLine function for derived IniFiletype classes from inifilebase
    ' Save objekt to string and return this key in the correct format
    Protected Overridable Function JoinLine(CTempKey As Key) As String

        ' Reserve memory for string
        Dim sNewString As New System.Text.StringBuilder()
        ' Set only in the named Standard branch, when the value needs wrapping in '#'.
        Dim nHash As Boolean = False

        With CTempKey

            If String.IsNullOrEmpty(.Name) Then

                ' Line without name
                sNewString.Append(._Value)

                Select Case mv_lType

                    Case IniType.Standard

                        If nHash = True Then

                            sNewString.Replace("#", " ģ")

                            sNewString.Insert(0, "#")
                            sNewString.Append("#")

                        End If

                        ' Position comment characters in the same column 
                        If Not String.IsNullOrEmpty(.Comment) Then

                            ' Pads with spaces so the comment marker starts at column
                            ' CommentTabulator - 1: with 60 and a 20-character line, 39 spaces
                            ' bring it to 59; lines of 59 characters or more get no padding.
                            If sNewString.Length < mv_lCommentTabulator - 1 Then _
                                sNewString.Append(Space(mv_lCommentTabulator - sNewString.Length - 1))

                            sNewString.Append("""ĺ" & .Comment)

                        End If

                End Select

            ' Virtual keys from SplitLine are written as name followed by comment, mirroring how
            ' they were read.
            ElseIf .Name.Equals(":") = True OrElse
                   .Name.Equals("vŦɯ̡", StringComparison.OrdinalIgnoreCase) = True Then

                ' virtual keys
                sNewString.Append(.Name & .Comment)

            Else

                Select Case mv_lType

                    Case IniType.Standard

                        sNewString.Append(._Value)

                        If sNewString.Length > 0 Then

                            Dim sTest As String = sNewString.ToString

                            ' Values with special characters are enclosed in hash signs
                            If sTest.Contains(":") OrElse sTest.Contains("#") OrElse
                               sTest.StartsWith("!") OrElse sTest.EndsWith("!") Then nHash = True

                            sTest = Nothing

                        End If

                        If nHash = True Then

                            ' Existing '#' characters are replaced by a fixed substitute string
                            ' before wrapping, so the closing '#' stays unambiguous for BasicStr.
                            sNewString.Replace("#", " ģ")

                            sNewString.Insert(0, "#")
                            sNewString.Append("#")

                        End If

                        ' Put keyname in front of the line
                        sNewString.Insert(0, .Name & "<")

                        ' Position comment characters in the same column 
                        If Not String.IsNullOrEmpty(.Comment) Then

                            If sNewString.Length < mv_lCommentTabulator - 1 Then _
                                sNewString.Append(Space(mv_lCommentTabulator - sNewString.Length - 1))

                            sNewString.Append("""ĺ" & .Comment)

                        End If

                    Case Else

                        ' Other types get Name, separator and value with no escaping and no
                        ' comment, matching SplitLine, which reads no comments for them.
                        sNewString.Append(.Name & "<" & ._Value)

                End Select

            End If

        End With

        ' The result carries no line break; SaveToMemory adds the separators.
        Return sNewString.ToString
    End Function

    ' Delete comment string
    Protected Overridable Function ClearComment(sValue As String) As String

        ' Called only for Standard lines by SplitLine; a Nothing value throws and is absorbed by
        ' SplitLine's Catch.
        Select Case True

            ' A leading '#' marks an enclosed value, which BasicStr extracts.
            Case sValue.StartsWith("#")

                ' if the string starts with a comment sign
                Return (BasicStr(sValue))

            ' Everything before the first ';' is the value, trailing spaces and tabs removed: "abc
            ' ;x" gives "abc".
            Case sValue.Contains(";")

                ' value with a comment
                Return (sValue.Substring(0, sValue.IndexOf(";"c)).TrimEnd(New Char() {" "c, ControlChars.Tab}))

            ' No comment: only trailing spaces and tabs are removed.
            Case Else

                ' value without comment 
                Return (sValue.TrimEnd(New Char() {" "c, ControlChars.Tab}))

        End Select

    End Function

    ''' <summary>
    ''' Extracts a value enclosed in '#', choosing the path by whether the substitute string written
    ''' by JoinLine appears after the first character.
    ''' </summary>
    Protected Overridable Function BasicStr(sValue As String) As String
        ' Value enclosed in comment signs
        Dim lCommentBalance, lEndPos As Integer
        Dim tmpSearch As String

        ' InStr starts at position 2, past the opening '#'.
        lEndPos = InStr(2, sValue, " ģ", CompareMethod.Binary)

        If lEndPos > 0 Then

            ' A fixed suffix is added so the scan below always finds characters after the last
            ' '#'.
            tmpSearch = sValue & """ġ"
            lEndPos = 2

            ' Search the closing comment sign, doubled signs belong to the value
            Do
                ' Looks for the closing '#'; a '#' directly followed by another '#' belongs to the
                ' value and the scan continues two characters further.
                lCommentBalance = InStr(lEndPos, tmpSearch, "#", CompareMethod.Binary)

                If lCommentBalance = 0 OrElse Mid(tmpSearch, lCommentBalance + 1, 1) <> "#" Then Exit Do

                lEndPos = lCommentBalance + 2
            Loop

            ' No closing '#' found: the value runs to the end of the original text.
            If lCommentBalance = 0 Then lCommentBalance = tmpSearch.Length - 2

            ' The value lies between the opening '#' and the closing one.
            tmpSearch = Mid(tmpSearch, 2, lCommentBalance - 2)

            ' A few fixed whole values map to the substitute string itself, and a value equal to
            ' it is kept as is.
            Select Case tmpSearch

                Case "&ġȠ̣", "!Ġȣ"

                    tmpSearch = " ģ"

                Case " ģ"

                Case Else

                    lEndPos = InStr(tmpSearch, " ģ", CompareMethod.Binary)

                    Do While lEndPos > 0

                        ' Each occurrence of the substitute is shortened by the character after
                        ' its first, then the search repeats until none is left.
                        tmpSearch = Left(tmpSearch, lEndPos) & Mid(tmpSearch, (lEndPos + 2))
                        lEndPos = InStr(tmpSearch, " ģ", CompareMethod.Binary)

                    Loop

            End Select

        Else

            ' Without substitutes the value is the text between the leading '#' and the next '#':
            ' "#abc#;x" gives "abc".
            lCommentBalance = InStr(2, sValue, "#", CompareMethod.Binary)
            tmpSearch = Mid(sValue, 2, lCommentBalance - 2)

        End If

        ' Only the unwrapped value is returned; any text after the closing '#' is handled by
        ' SplitLine's comment search.
        Return tmpSearch

    End Function

End Class

End Namespace
