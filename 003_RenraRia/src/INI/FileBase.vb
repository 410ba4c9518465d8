Imports System.IO
Imports RenraRia.Localization

Namespace INI
''' <summary>
''' Represents a file in INI format with storage of the sections and comments.
''' </summary>
<System.Diagnostics.DebuggerDisplay("INI.File({mv_sFile}): Count = {Count}")>
Partial Public Class FileBase
    Implements ILocalizationResource

    ''' <summary>
    ''' Is fired, when file was modified.
    ''' </summary>
    Public Event Modified As ModifiedEventHandler

    ''' <summary>
    ''' The folder under the documents path that holds the settings files of the tools.
    ''' </summary>
    Public Const CNFFolderName As String = "Config"

    ''' <summary>
    ''' Is fired, when a section was not found.
    ''' </summary>
    Public Event SectionNotFound As SectionNotFoundEventHandler

    ''' <summary>
    ''' Is fired while auto load if the file has been modified.
    ''' </summary>
    Public Event AutoLoaded As AutoLoadedEventHandler

    ''' <summary>
    ''' Is fired when the auto load status has changed.
    ''' </summary>
    Public Event AutoLoadModified As AutoLoadModifiedEventHandler

    ''' <summary>
    ''' Is fired when the auto save status has changed.
    ''' </summary>
    Public Event AutoSaveModified As AutoSaveModifiedEventHandler

    ''' <summary>
    ''' Is fired when the auto save timeout has been changed.
    ''' </summary>
    Public Event AutoSaveIntervalModified As AutoSaveIntervalModifiedEventHandler

    Public Shared ReadOnly SectionNameInvalidLiterals As String = LITERAL_4

    Private Shared ReadOnly _ResourceClassName As String = LITERAL_39

    ''' <summary>
    ''' Resource strings.
    ''' </summary>
    Protected Shared _Resources() As String = LoadResources()

    ''' <summary>
    ''' Name of the file in INI format including path.
    ''' </summary>
    Protected mv_sFile As String = LITERAL_1

    ''' <summary>
    ''' Containing all defined sections of the file.
    ''' </summary>
    Protected _aSections As New List(Of Section)

    ''' <summary>
    ''' Active section of the file.
    ''' </summary>
    Protected _ActiveSection As INI.Section = Nothing

    ''' <summary>
    ''' Type of the INI file.
    ''' </summary>
    Protected mv_lType As INI.Typ = Typ.Standard

    ''' <summary>
    ''' Position of the tabulator for the comment.
    ''' </summary>
    Protected mv_lCommentTabulator As Integer = 60

    ''' <summary>
    ''' Load success.
    ''' </summary>
    Protected _LoadSuccess As Boolean = False

    ''' <summary>
    ''' True if the file is read only.
    ''' </summary>
    Protected mv_bReadOnly As Boolean = False

    ''' <summary>
    ''' True if a backup of the file should be generated.
    ''' </summary>
    Protected mv_bBackup As Boolean = False

    ''' <summary>
    ''' True if the file has changed.
    ''' </summary>
    Protected mv_bDirty As Boolean = False

    ''' <summary>
    ''' The copy right string in the header of the file.
    ''' </summary>
    Protected mv_Copyright As String = LITERAL_3 & Year(Now) & LITERAL_2

    ''' <summary>
    ''' The place holder for simulating the text properties.
    ''' </summary>
    Protected mv_aPlaceHolder() As String = {LITERAL_5, LITERAL_6, LITERAL_7, LITERAL_7}

    ''' <summary>
    ''' True for coding the file.
    ''' </summary>
    Protected mv_bCoded As Boolean = False

    ''' <summary>
    ''' Code mode used if the file is encoded.
    ''' </summary>
    Protected mv_CodeType As CodeType = INI.CodeType.Code1

    ''' <summary>
    ''' The error container.
    ''' </summary>
    Public [Error] As ErrorContainer

    Protected Const mv_ForReading As Integer = 1
    Protected Const mv_ForWriting As Integer = 2
    Protected Const mv_ForAppending As Integer = 8

    ''' <summary>
    ''' The creation date of the file.
    ''' </summary>
    Protected mv_CreationDate As Date

    ''' <summary>
    ''' True if the creation date is used.
    ''' </summary>
    Protected mv_bCreationDateUse As Boolean = False

    ''' <summary>
    ''' Time of the last file change.
    ''' </summary>
    Protected _FileTime As Date = Now()

    ''' <summary>
    ''' Resource base class for the language.
    ''' </summary>
    Private Shared WithEvents _LocalizationBase As LanguageResourceBase

    ''' <summary>
    ''' The name of the current culture.
    ''' </summary>
    Private Shared _CurrentCultureName As String

    ''' <summary>
    ''' The active interval of auto save.
    ''' </summary>
    Protected _SaveInterval As Double = 30000

    ''' <summary>
    ''' True if auto save is active.
    ''' </summary>
    Protected _AutoSave As Boolean = False

    ''' <summary>
    ''' The timer for auto save
    ''' </summary>
    Protected _Timer As System.Timers.Timer

    ''' <summary>
    ''' The object to synchronize the de-installation of the auto save timer.
    ''' </summary>
    Private _TimerDeInstall As New Object()

    ''' <summary>
    ''' True if auto load is active.
    ''' </summary>
    Protected _AutoLoad As Boolean = False

    ''' <summary>
    ''' The system file watcher for the auto load function.
    ''' </summary>
    Protected _IOWatcher As System.IO.FileSystemWatcher

    ''' <summary>
    ''' The synchronization object for auto load.
    ''' </summary>
    Protected _SyncIOWatcher As New Object()

    ''' <summary>
    ''' True if the watcher has been suspended to avoid a self event.
    ''' </summary>
    Private _WatcherSuspend As Boolean = False

    ''' <summary>
    ''' Synchronizes the events of auto load.
    ''' </summary>
    Private _LoadByEventSync As New Object()

    ''' <summary>
    ''' Synchronizes the events of auto save.
    ''' </summary>
    Private _ThreadSaveSave As New Object()

    Public Sub New()
        Me.Error = New ErrorContainer()
        _ActiveSection = New Section(Me.Error, Me) With {.INIType = mv_lType}
        _aSections.Add(_ActiveSection)
    End Sub

    ''' <summary>
    ''' Creates a new instance of a file in INI format and in memory.
    ''' </summary>
    ''' <param name="e">The error container shared to INI only.</param>
    ''' <remarks>
    ''' If the error container is not shared to INI it will be created internal
    ''' and all errors can only be view from here.
    ''' </remarks>
    Public Sub New(e As ErrorContainer)
        If e Is Nothing Then
            Me.Error = New ErrorContainer
        Else
            Me.Error = e
        End If
        _ActiveSection = New Section(Me.Error, Me) With {.INIType = mv_lType}
        _aSections.Add(_ActiveSection)
    End Sub

    ''' <summary>
    ''' Creates a new instance of a file in INI format.
    ''' </summary>
    ''' <param name="FileName">The name of the file and path.</param>
    Public Sub New(FileName As String)
        Me.Error = New ErrorContainer()
        Me.FileName = FileName
    End Sub

    ''' <summary>
    ''' Creates a new instance of a file in INI format.
    ''' </summary>
    ''' <param name="FileName">The name of the file and path.</param>
    ''' <remarks>
    ''' If the error container is not shared to INI via this constructor an instance will automatically 
    ''' be created internal and no error can be viewed.
    ''' </remarks>
    Public Sub New(FileName As String, e As ErrorContainer)
        If e Is Nothing Then
            Me.Error = New ErrorContainer()
        Else
            Me.Error = e
        End If
        Me.FileName = FileName
    End Sub

    ''' <summary>
    ''' Creates a new instance of a file without file.
    ''' </summary>
    ''' <param name="s">The stream to the data.</param>
    ''' <param name="k">The key for the encryption.</param>
    ''' <exception cref="CryptographicException">Invalid key.</exception>
    ''' <exception cref="ObjectDisposedException">The object has already been disposed.</exception>
    Public Sub New(s As Stream, k As Key)
        Me.Error = New ErrorContainer()
        Dim aData(CInt(s.Length - 1)) As Byte
        Dim lChunk As Integer = Math.Min(CInt(s.Length), 4096)
        Dim lRead As Integer
        Dim lPos As Integer = 0

        While True
            lRead = s.Read(aData, lPos, lChunk)
            If lRead = 0 Then
                'all processed
                Exit While
            End If
            lPos += lRead

            If lPos >= aData.Length Then
                'all processed
                Exit While
            End If
            If (lPos + lChunk) >= aData.Length Then
                'less bytes are left so thats more efficient
                lChunk = aData.Length - lPos
                Continue While
            End If
        End While
        LoadFromMemory(Decode(aData))
        _LoadSuccess = True
    End Sub

    ''' <summary>
    ''' Creates a new instance of a file without file.
    ''' </summary>
    ''' <param name="s">The stream to the data.</param>
    ''' <param name="lSize">The size of the data to process.</param>
    ''' <param name="k">The key for the encryption.</param>
    ''' <exception cref="CryptographicException">Invalid key.</exception>
    ''' <exception cref="ObjectDisposedException">The object has already been disposed.</exception>
    Public Sub New(s As Stream, lSize As Integer, k As Key)
        Me.Error = New ErrorContainer()
        Dim aData(lSize - 1) As Byte
        Dim lChunk As Integer = Math.Min(lSize, 4096)
        Dim lRead As Integer
        Dim lPos As Integer = 0

        While True
            lRead = s.Read(aData, lPos, lChunk)
            If lRead = 0 Then
                'all processed
                Exit While
            End If
            lPos += lRead

            If lPos >= aData.Length Then
                'all processed
                Exit While
            End If
            If (lPos + lChunk) >= aData.Length Then
                'less bytes are left so thats more efficient
                lChunk = aData.Length - lPos
                Continue While
            End If
        End While
        LoadFromMemory(Decode(aData))
        _LoadSuccess = True
    End Sub

    ''' <summary>
    ''' Resource strings.
    ''' </summary>
    Public Shared Function ResourceString(ri As ResourceIndex) As String
        Return _Resources(ri)
    End Function
End Class
End Namespace
