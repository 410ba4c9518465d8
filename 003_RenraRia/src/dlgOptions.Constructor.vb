Imports INI

Imports RenraRia.Dialog.Routinen

Imports RenraRia.Initialization

Partial Public Class dlgOptions
  Inherits System.Windows.Forms.Form

#Region "Class Member"
  Private Shared ReadOnly _ResourceClassName As String = "WPIPTC.dlgOptions"
  ''' <summary>
  ''' Filled once for the type by GetLocalResources. CreateGrid reads captions from it by fixed
  ''' index (0 to 33, 85 to 88, 92 and 93), so the array needs at least 94 entries.
  ''' </summary>
  Private Shared _Resources As String() = GetLocalResources()

  Private WithEvents _oINI As INI.FileBase
  Private WithEvents _oWinInit As InitClasses
  Private WithEvents _oSection As INI.Section

  Private WithEvents _oIPTCReplace As INI.FileBase

#End Region

#Region "Construction / Destruction"

  Public Sub New(ByVal oInit As InitClasses)

    MyBase.New()

    ' Aufruf für den Windows-Form-Designer erforderlich.
    InitializeComponent()
    SetControlTagParent()

    HelpProvider.HelpNamespace = AppFunctions.HelpProvider()

    _oINI = oInit.PropertyFile
    _oSection = oInit.PropertySection
    _oWinInit = oInit

    ' A reset InitClasses is reinitialised rather than saved. Either way the property file is
    ' flushed with Save(False) before the language and grid are built.
    If (_oWinInit.IsReseted) Then
      _oWinInit.InitialAfterReset()
    Else
      _oWinInit.Save()
    End If
    _oINI.Save(False)

    InitialLanguage()

    CreateGrid()

    RenraRia.Dialog.Routinen.Graphics.GenerateBackgroundImageBarOS(tsAddress, Color.GreenYellow)

    ' Saved a second time because CreateGrid adds any missing sections and keys to _oINI.
    _oINI.Save(False)

  End Sub

#End Region

End Class
