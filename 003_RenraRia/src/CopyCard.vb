' Holds the state of a Windows Forms dialog: option flags, INI configuration handles, a list of
' file records, a list of ScanDrive actions and a localization object shared across instances. The
' constructor only builds the designer controls. Dispose releases the designer component container
' before handing off to the base form.
Imports System.IO
Imports Microsoft.Win32
Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class CopyCard
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnFavoritesDel As Button
    Friend WithEvents chkXMPImport As CheckBox
    Friend WithEvents chkDoEject As CheckBox
    Friend WithEvents cmdLoadFromFolder As ColorButton

    Public Event FirstFile As FirstFileEventHandler

    Private _WinInit As RenraRia.Initialization.InitClasses
    Private _INI As INI.FileBase
    Private _BatchINI As INI.FileBase
    Private _Section As INI.Section
    Private _DelegateStatus As StatusDelegate

    ''' <summary>
    ''' Both lists are created at declaration, so they already exist when the constructor runs and
    ''' can be added to without a Nothing check.
    ''' </summary>
    Private _CopiedFiles As List(Of RenraRia.File.FileInfo) = New List(Of RenraRia.File.FileInfo)
    Private _ActionList As List(Of ScanDrive) = New List(Of ScanDrive)

    Private _BatchReady As Boolean = False

    Private _IPTCSequences As EscapeSequence() = New EscapeSequence() {} 'Definition IPTC-Charset zuweisen

    Private _bAbort As Boolean = False
    Private _Run As Boolean = False

    'Diverse Optionen
    Private _bThumbShow As Boolean = True
    Private _bDelArchive As Boolean = True
    Private _bCopyArchiveOnly As Boolean = False
    Private _bDelPicsWithReadOnly As Boolean = False

    Private _XMPImport As Boolean = False
    Private _DoEject As Boolean = False

    Private _ExcludePaths As String = qi.gdo("9ĺ")

    Private _MessageBox As dlgMessage = Nothing
    Private _tba As Microsoft.WindowsAPICodePack.Taskbar.TaskbarManager

    ''' <summary>
    ''' Shared, so every instance of the form sees the same localization object, and assigning it in
    ''' one instance changes it for all.
    ''' </summary>
    Friend Shared WithEvents _LocalizationBase As RenraRia.Localization.LanguageResourceBase
    Private Shared _CurrentCultureName As String

    ''' <summary>
    ''' Two separate lock objects, so code locking one does not block code locking the other.
    ''' </summary>
    Private oLock As Object = New Object
    Private SyncStatus As Object = New Object

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
    End Sub

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base form is disposed even if disposing the container
        ' throws.
        Try
            ' The container is released only when disposing is True, not on a finalizer pass, and
            ' is skipped while it is still Nothing.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
