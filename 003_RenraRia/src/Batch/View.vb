' Declares the state of a batch-editing view, one part of a partial class: references to its
' toolbar items, lists, buttons, text boxes and number fields, constants that locate those
' controls by position, INI file references, shared variable tables and localization state. Most
' control fields are WithEvents, so handlers marked with Handles elsewhere in the class follow
' whichever control is currently assigned, and assigning Nothing detaches them. The controls are
' found by walking child collections with the index constants.
#Region "Imports"
Imports System.ComponentModel
Imports System.Runtime.InteropServices.ComTypes
#End Region ' Imports

Namespace Batch
Partial Public Class View
  Implements IDisposable
  Implements RenraRia.Localization.ILocalizationResource


#Region " IDisposable Support "
#End Region ' IDisposable Support

#Region " Properties "
#End Region ' Properties

#Region " Variables "

#Region "  m_INI "
  ''' <summary>
  ''' Declared without WithEvents, so unlike mv_INI no handler of this class can be bound to its
  ''' events.
  ''' </summary>
  Private _INIDefinition As INI.File

  ''' <summary>
  ''' Assigning a different file moves the Handles subscriptions of this class to that file, and
  ''' assigning Nothing ends them.
  ''' </summary>
  Private WithEvents mv_INI As INI.FileBase
#End Region ' m_INI

#Region "  m_FileView "
  ''' <summary>
  ''' WithEvents, so the thumbnail view's events reach this class through Handles clauses on this
  ''' field.
  ''' </summary>
  Private WithEvents mv_FileView As Thumbnail.View
#End Region ' m_FileView

#Region "  m_ToolStrip "
  Private WithEvents mv_ToolStrip As ToolStrip
  ''' <summary>
  ''' Neither the progress bar nor the status label is WithEvents, so this class cannot bind
  ''' handlers to them through Handles.
  ''' </summary>
  Private mv_ProgressBar As ToolStripProgressBar
  Private mv_Status As ToolStripStatusLabel
  Private _PoolName As String
  Private _DirtyControl As Control
#End Region ' m_ToolStrip

#Region "  m_cmdAction "
  Private WithEvents mv_cmdAction As ToolStripButton
#End Region ' m_cmdAction

#Region " m_cmdBatchSectionAdd "
  Private WithEvents mv_cmdBatchSectionAdd As ToolStripButton
#End Region ' m_cmdBatchSectionAdd

#Region " m_cmdBatchSectionDel "
  Private WithEvents mv_cmdBatchSectionDel As ToolStripButton
#End Region ' m_cmdBatchSectionDel

#Region "  m_lstBatchSectionList "
  Private WithEvents mv_lstBatchSectionList As ToolStripWPComboBox
#End Region ' m_lstBatchSectionList

#Region "  m_lstBatchWork "
  Private WithEvents mv_lstBatchWork As VelmeLix
#End Region ' m_lstBatchWork

#Region "  m_cmdBatchDel "
  Private WithEvents mv_cmdBatchDel As System.Windows.Forms.Button
#End Region ' m_cmdBatchDel

#Region "  m_cmdBatchUp "
  Private WithEvents mv_cmdBatchUp As System.Windows.Forms.Button
#End Region ' m_cmdBatchUp

#Region "  m_cmdBatchDown "
  Private WithEvents mv_cmdBatchDown As System.Windows.Forms.Button
#End Region ' m_cmdBatchDown

#Region "  m_BatchTabView "
  Private WithEvents mv_BatchTabView As System.Windows.Forms.TabControl
#End Region ' m_BatchTabView

#Region "  m_lstTransferBatchIPTC "
  Private WithEvents mv_lstTransferBatchIPTC As System.Windows.Forms.ListBox
#End Region ' m_lstTransferBatchIPTC

#Region "  m_lstTransferBatchExif "
  Private WithEvents mv_lstTransferBatchExif As System.Windows.Forms.ListBox
#End Region ' m_lstTransferBatchExif

#Region "  m_cmbTransferBatchDirection "
  Private WithEvents mv_cmbTransferBatchDirection As System.Windows.Forms.ComboBox
#End Region '  m_cmbTransferBatchDirection

#Region "  m_cmdTransferBatchAdd "
  Private WithEvents mv_cmdTransferBatchAdd As System.Windows.Forms.Button
#End Region ' m_cmdTransferBatchAdd

#Region "  m_numIPTCArrayPos "
  Private WithEvents mv_numIPTCArrayPos As System.Windows.Forms.NumericUpDown
#End Region ' m_numIPTCArrayPos

#Region "  m_numEXIFArrayPos "
  Private WithEvents mv_numEXIFArrayPos As System.Windows.Forms.NumericUpDown
#End Region ' m_numEXIFArrayPos

#Region "  m_lstValueSetBatchMetaType "
  Private WithEvents mv_lstValueSetBatchMetaType As System.Windows.Forms.ListBox
#End Region ' m_lstValueSetBatchMetaType

#Region "  m_lstValueSetBatchVariable "
  Private WithEvents mv_lstValueSetBatchVariable As System.Windows.Forms.ListBox
#End Region ' m_lstValueSetBatchVariable

#Region "  m_txtValueSetBatchValue "
  Private WithEvents mv_txtValueSetBatchValue As System.Windows.Forms.TextBox
#End Region ' m_txtValueSetBatchValue

#Region "  m_cmdValueSetBatchAdd "
  Private WithEvents mv_cmdValueSetBatchAdd As System.Windows.Forms.Button
#End Region ' m_cmdValueSetBatchAdd

#Region "  m_cmdValueSetBatchEdit "
  Private WithEvents mv_cmdValueSetBatchEdit As System.Windows.Forms.Button
#End Region ' m_cmdValueSetBatchEdit

#Region "  m_cmdValueSetVariable "
  Private WithEvents mv_cmdValueSetVariable As System.Windows.Forms.Button
#End Region ' m_cmdValueSetVariable

#Region "  m_AutoCompleteExifVars "
  ''' <summary>
  ''' Unlike the other control fields, this one is Protected, so a derived class can reach it and
  ''' attach its own Handles clauses.
  ''' </summary>
  Protected WithEvents mv_AutoCompleteExifVars As AutoComplete
#End Region ' m_AutoCompleteExifVars

#Region "  m_btnBatchValueSetValueCopyright "
  Private WithEvents mv_btnBatchValueSetValueCopyright As System.Windows.Forms.Button
#End Region ' m_btnBatchValueSetValueCopyright

#Region "  m_lstBatchReplaceMetaType "
  Private WithEvents mv_lstBatchReplaceMetaType As System.Windows.Forms.ListBox
#End Region ' m_lstBatchReplaceMetaType

#Region "  m_lstBatchReplaceVariable "
  Private WithEvents mv_lstBatchReplaceVariable As System.Windows.Forms.ListBox
#End Region ' m_lstBatchReplaceVariable

#Region "  m_txtBatchReplaceSearchValue "
  Private WithEvents mv_txtBatchReplaceSearchValue As System.Windows.Forms.TextBox
#End Region ' m_txtBatchReplaceSearchValue

#Region "  m_lstBatchReplaceSearchValue "
  Private WithEvents mv_lstBatchReplaceSearchValue As System.Windows.Forms.ListBox
#End Region ' m_lstBatchReplaceSearchValue

#Region "  m_cmdBatchReplaceSearchValueDel "
  Private WithEvents mv_cmdBatchReplaceSearchValueDel As System.Windows.Forms.Button
#End Region ' m_cmdBatchReplaceSearchValueDel

#Region "  m_cmdBatchReplaceSearchValueAdd "
  Private WithEvents mv_cmdBatchReplaceSearchValueAdd As System.Windows.Forms.Button
#End Region ' m_cmdBatchReplaceSearchValueAdd

#Region "  m_txtBatchReplaceNewValue "
  Private WithEvents mv_txtBatchReplaceNewValue As System.Windows.Forms.TextBox
#End Region ' m_txtBatchReplaceNewValue

#Region "  m_cmdBatchReplaceEdit "
  Private WithEvents mv_cmdBatchReplaceEdit As System.Windows.Forms.Button
#End Region ' m_cmdBatchReplaceEdit

#Region "  m_cmdBatchReplaceAdd "
  Private WithEvents mv_cmdBatchReplaceAdd As System.Windows.Forms.Button
#End Region ' m_cmdBatchReplaceAdd

#Region "  m_cmdBatchReplaceVariable "
  Private WithEvents mv_cmdBatchReplaceVariable As System.Windows.Forms.Button
#End Region ' m_cmdBatchReplaceVariable

#Region "  m_btnBatchReplaceValueCopyright "
  Private WithEvents mv_btnBatchReplaceValueCopyright As System.Windows.Forms.Button
#End Region ' m_btnBatchReplaceValueCopyright

#Region "  m_btnBatchReplaceSearchCopyright "
  Private WithEvents mv_btnBatchReplaceSearchCopyright As System.Windows.Forms.Button
#End Region ' m_btnBatchReplaceSearchCopyright

#Region "  m_lstBatchXMPActionVariable "
  Private WithEvents mv_lstBatchXMPActionVariable As VelmeLix
#End Region ' m_lstBatchXMPActionVariable

#Region "  m_lstBatchXMPActionType "
  Private WithEvents mv_lstBatchXMPActionType As VelmeLix
#End Region ' m_lstBatchXMPActionType

#Region "  m_cmdBatchXMPActionAdd "
  Private WithEvents mv_cmdBatchXMPActionAdd As System.Windows.Forms.Button
#End Region ' m_cmdBatchXMPActionAdd

#Region "  m_cmdBatchXMPActionEdit "
  Private WithEvents mv_cmdBatchXMPActionEdit As System.Windows.Forms.Button
#End Region ' m_cmdBatchXMPActionEdit

#Region " m_lstBatchMiscAction "
  Private WithEvents mv_lstBatchMiscAction As VelmeLix
#End Region ' m_lstBatchMiscAction

#Region " m_txtBatchMiscValue "
  Private WithEvents mv_txtBatchMiscValue As System.Windows.Forms.TextBox
#End Region ' m_txtBatchMiscValue

#Region " m_btnBatchMiscAdd "
  Private WithEvents mv_btnBatchMiscAdd As System.Windows.Forms.Button
#End Region ' m_btnBatchMiscAdd

#Region " m_btnBatchMiscEdit "
  Private WithEvents mv_btnBatchMiscEdit As System.Windows.Forms.Button
#End Region ' m_btnBatchMiscEdit

#End Region ' Variables

#Region " Control indexes "
  ' Stellen der Controls in der Registerkarte "tabBatch" des Hauptfensters (Reihenfolge, in der
  ' frmWPIPTC.InitializeComponent sie hinzufügt), der Werkzeugleiste und Namen der Batch-INI-Datei.
  ' Registerkarte: ToolStripContainer, darin der Teiler; links das TabControl, rechts die Tabelle der Arbeitsliste
  Private Const cIndexContainer As Integer = 0
  ''' <summary>
  ''' Several constants are 0 because each index counts only within its own parent's Controls
  ''' collection. Example: the IPTC list is child 0 of the container in the tab, then the split's
  ''' left side holds the TabControl, page cIndexTransferPage = 0, its table cIndexTransferTable =
  ''' 0, and inside it cIndexLstTransferBatchIPTC = 0.
  ''' </summary>
  Private Const cIndexBatchTabView As Integer = 0
  Private Const cIndexWorkTable As Integer = 0
  ' Arbeitsliste (ihre Schrift zeigt ungespeicherte Änderungen), Löschen, Auf, Ab
  Private Const cIndexDirtyControl As Integer = 0
  ''' <summary>
  ''' These four indices are contiguous, so a control inserted ahead of any of them in that
  ''' collection shifts every later index by one.
  ''' </summary>
  Private Const cIndexLstBatchWork As Integer = 0
  Private Const cIndexCmdBatchDel As Integer = 1
  Private Const cIndexCmdBatchUp As Integer = 2
  Private Const cIndexCmdBatchDown As Integer = 3
  ' Übertragen: Seite, Tabelle, IPTC, Exif, IPTC-Stelle, Exif-Stelle, Richtung, Hinzufügen
  Private Const cIndexTransferPage As Integer = 0
  Private Const cIndexTransferTable As Integer = 0
  ''' <summary>
  ''' The transfer table's positions 0 to 5 are all used in order, so no child without a field sits
  ''' between them.
  ''' </summary>
  Private Const cIndexLstTransferBatchIPTC As Integer = 0
  Private Const cIndexLstTransferBatchExif As Integer = 1
  Private Const cIndexNumIPTCArrayPos As Integer = 2
  Private Const cIndexNumEXIFArrayPos As Integer = 3
  Private Const cIndexCmbTransferBatchDirection As Integer = 4
  Private Const cIndexCmdTransferBatchAdd As Integer = 5
  ' Werte setzen: Seite, Tabelle, Metadatenart, Variable, Wert, Hinzufügen, Ändern, Variablen, Copyright
  Private Const cIndexValueSetPage As Integer = 1
  Private Const cIndexValueSetTable As Integer = 0
  Private Const cIndexLstValueSetBatchMetaType As Integer = 1
  Private Const cIndexLstValueSetBatchVariable As Integer = 3
  Private Const cIndexTxtValueSetBatchValue As Integer = 5
  Private Const cIndexCmdValueSetBatchAdd As Integer = 8
  Private Const cIndexCmdValueSetBatchEdit As Integer = 9
  Private Const cIndexCmdValueSetVariable As Integer = 6
  Private Const cIndexBtnBatchValueSetValueCopyright As Integer = 7
  ' Ersetzen: Seite, Tabelle, Metadatenart, Variable, Suchtext, Suchwerte, Suchwert löschen, Suchwert hinzufügen,
  ' neuer Wert, Ändern, Hinzufügen, Variablen, Copyright (neuer Wert), Copyright (Suchtext)
  Private Const cIndexReplacePage As Integer = 2
  Private Const cIndexReplaceTable As Integer = 0
  Private Const cIndexLstBatchReplaceMetaType As Integer = 1
  Private Const cIndexLstBatchReplaceVariable As Integer = 3
  Private Const cIndexTxtBatchReplaceSearchValue As Integer = 5
  Private Const cIndexLstBatchReplaceSearchValue As Integer = 8
  Private Const cIndexCmdBatchReplaceSearchValueDel As Integer = 9
  Private Const cIndexCmdBatchReplaceSearchValueAdd As Integer = 7
  Private Const cIndexTxtBatchReplaceNewValue As Integer = 11
  Private Const cIndexCmdBatchReplaceEdit As Integer = 15
  Private Const cIndexCmdBatchReplaceAdd As Integer = 14
  Private Const cIndexCmdBatchReplaceVariable As Integer = 13
  Private Const cIndexBtnBatchReplaceValueCopyright As Integer = 12
  Private Const cIndexBtnBatchReplaceSearchCopyright As Integer = 6
  ' XMP: Seite, Tabelle, Variable, Aktion, Hinzufügen, Ändern
  Private Const cIndexXMPPage As Integer = 3
  Private Const cIndexXMPTable As Integer = 0
  Private Const cIndexLstBatchXMPActionVariable As Integer = 3
  Private Const cIndexLstBatchXMPActionType As Integer = 1
  Private Const cIndexCmdBatchXMPActionAdd As Integer = 4
  Private Const cIndexCmdBatchXMPActionEdit As Integer = 5
  ' Sonstiges: Seite, Tabelle, Aktion, Wert, Hinzufügen, Ändern
  Private Const cIndexMiscPage As Integer = 4
  Private Const cIndexMiscTable As Integer = 0
  Private Const cIndexLstBatchMiscAction As Integer = 1
  Private Const cIndexTxtBatchMiscValue As Integer = 3
  Private Const cIndexBtnBatchMiscAdd As Integer = 4
  Private Const cIndexBtnBatchMiscEdit As Integer = 5
  ' Werkzeugleiste: Start, Liste der gespeicherten Arbeitslisten, Speichern, Löschen, Auswahl speichern, Liste laden
  Private Const cIndexCmdAction As Integer = 0
  Private Const cIndexLstBatchSectionList As Integer = 2
  Private Const cIndexCmdBatchSectionAdd As Integer = 3
  Private Const cIndexCmdBatchSectionDel As Integer = 4
  Private Const cIndexSaveSelection As Integer = 6
  Private Const cIndexLoadList As Integer = 7
  ' Batch-INI-Datei im Eigenschaftenverzeichnis, Verknüpfung auf eine andere Stelle, Trenner, beim Start geladene Liste
  Private Const cBatchININame As String = "Batch.ini"
  Private Const cBatchLinkName As String = "Batch.ini.lnk"
  ''' <summary>
  ''' This is Shared ReadOnly rather than Const because DirectorySeparatorChar is a runtime Char
  ''' field. VB widens it to a one-character String, for example "\" on Windows.
  ''' </summary>
  Private Shared ReadOnly cPathSeparator As String = System.IO.Path.DirectorySeparatorChar
  Private Const cStartSection As String = ""
#End Region ' Control indexes







  ''' <summary>
  ''' One array per metadata kind. Being Public Shared, each is one table for every View and for any
  ''' outside code, and it stays Nothing until something assigns it.
  ''' </summary>
  Public Shared _aIPTCVariables() As ListTranslateItem
  Public Shared _aExifVariables() As ListTranslateItem
  Public Shared _aXMPVariables() As ListTranslateItem
  Public Shared _aMiscVariables() As ListTranslateItem

  ''' <summary>
  ''' A plain reference to the main window that hosts the batch tab, without event binding.
  ''' </summary>
  Private mv_Form As frmWPIPTC

  ''' <summary>
  ''' WithEvents, so replacing the property file reattaches the handlers of this class to the new
  ''' object.
  ''' </summary>
  Private WithEvents _PropertyFile As INI.FileBase
  ''' <summary>
  ''' Shared, so one localization object and its event subscription serve the whole type rather than
  ''' each View.
  ''' </summary>
  Private Shared WithEvents _LocalizationBase As RenraRia.Localization.LanguageResourceBase

  ''' <summary>
  ''' Shared like the localization base, so the culture recorded here is the same for every
  ''' instance.
  ''' </summary>
  Private Shared _CurrentCultureName As String

#Region " Localization "
#Region "  Resource class "
  Private Shared ReadOnly _ResourceClassName As String = ""

  ''' <summary>
  ''' Filled once when the shared initializers run, before any instance uses the class. Whatever
  ''' GetResources reads from shared state must already be set at that point.
  ''' </summary>
  Private Shared _Resources() As String = GetResources()

#End Region ' Resource class

#End Region ' Localization

#Region " Member flags "
  ''' <summary>
  ''' Starts False. It is an instance field, so each View keeps its own value.
  ''' </summary>
  Private mv_bIntern_lstBatchReplaceSearchValue As Boolean
#End Region ' Member flags

End Class

End Namespace
