' Holds the menus, drive and directory watchers and language source of a directory-view user
' control; WithEvents lets Handles clauses bind to their events and rebind whenever a field is
' reassigned.
Partial Public Class DirView
    Inherits UserControl
    Implements RenraRia.Initialization.Initable, RenraRia.Localization.ILocalizationResource

#Region "Variables/Properties"

#Region "Events"
    Private WithEvents _MenuFile As ToolStripMenuItem
    Private WithEvents _MenuContextServer As ContextMenuStrip
    Private WithEvents _MenuContextNetwork As ContextMenuStrip
    Private WithEvents _NetworkAutoReadMenuItem As ToolStripMenuItem
    Private WithEvents _DriveChangeHandler As RenraRia.File.DriveChangeWatcher
    Private WithEvents _DirChangeHandler As System.IO.FileSystemWatcher
#End Region

#Region "Other Variables"
    ''' <summary>
    ''' Shared, so one language resource object serves every DirView instance rather than one per
    ''' control.
    ''' </summary>
    Private Shared WithEvents _LocalizationBase As RenraRia.Localization.LanguageResourceBase
#End Region

#End Region

End Class
