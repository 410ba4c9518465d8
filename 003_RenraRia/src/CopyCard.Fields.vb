' Holds the form's state: two INI file objects and a process dialog whose events it can handle,
' plus resource strings loaded once per type.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports IxteRio.Utils
Imports ZalvoVo.Helper
Imports IxteRio.Helper
Imports RenraRia.Localization

Partial Public Class CopyCard
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

#Region "Instance vars"

    Private WithEvents _RenameINI As INI.FileBase
    Private WithEvents _BatchDlg As frmProcess
    Private WithEvents _ProtokollINI As INI.FileBase

    Private Shared ReadOnly _ResourceClassName As String = ""
    ''' <summary>
    ''' Shared initializers run in declaration order, so _ResourceClassName is already assigned when
    ''' LoadResources runs.
    ''' </summary>
    Private Shared _Resources As String() = LoadResources()
#End Region

End Class
