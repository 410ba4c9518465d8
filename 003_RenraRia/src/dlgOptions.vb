' Declares the designer half of a partial Windows Forms dialog class that also implements
' ILocalizationResource. It releases the designer component container when the form is disposed.
' It declares the dialog's child controls and grid columns as WithEvents fields, and holds the
' private, shared and protected state fields. Because those fields are WithEvents, handlers can
' attach to them through Handles clauses.
Imports System.ComponentModel
Imports INI
Imports IxteRio.Core
Imports RenraRia
Imports RenraRia.Data.Address
Imports RenraRia.Data.Address.VCard
Imports RenraRia.Extensions
Imports RenraRia.Initialization
Imports RenraRia.Localization
Imports RenraRia.Validation

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class dlgOptions
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal h As Boolean)
        ' The Finally block makes the base Form disposal run even when disposing the container
        ' throws, so the base resources are still released.
        Try
            ' Managed components are disposed only when h is True, the explicit Dispose path; on
            ' the finalizer path managed objects must not be touched. A Nothing container is
            ' skipped.
            If h AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(h)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Assigning a new control to any WithEvents field detaches Handles-bound handlers from the old
    ''' control and attaches them to the new one.
    ''' </summary>
    Friend WithEvents tsbMakeStandard As ToolStripButton
    Friend WithEvents grpPropertyPlaces As GroupBox
    Friend WithEvents tlpPropertyPath As TableLayoutPanel
    Friend WithEvents btnINIWPMetaPath As Button
    Friend WithEvents labINIWPMetaPath As Label
    Friend WithEvents txtINIWPMetaPath As TextBox
    Friend WithEvents txtINIWPMetaResultPath As TextBox
    Friend WithEvents labINIReplacePath As Label
    Friend WithEvents txtINIReplacePath As TextBox
    Friend WithEvents btnINIReplacePath As Button
    Friend WithEvents txtINIReplaceResultPath As TextBox
    Friend WithEvents labINIBatchPath As Label
    Friend WithEvents txtINIBatchPath As TextBox
    Friend WithEvents btnINIBatchPath As Button
    Friend WithEvents txtINIBatchResultPath As TextBox
    Friend WithEvents labINISearchPath As Label
    Friend WithEvents txtINISearchPath As TextBox
    Friend WithEvents btnINISearchPath As Button
    Friend WithEvents txtINISearchResultPath As TextBox
    Friend WithEvents txtINIRenameResultPath As TextBox
    Friend WithEvents labINIRenamePath As Label
    Friend WithEvents txtINIRenamePath As TextBox
    Friend WithEvents btnINIRenamePath As Button
    Friend WithEvents labVCardPath As Label
    Friend WithEvents txtVCardPath As TextBox
    Friend WithEvents btnVCardPath As Button
    Friend WithEvents txtVCardResultPath As TextBox
    Friend WithEvents CodeSetName As DataGridViewTextBoxColumn
    Friend WithEvents CodeSetShortName As DataGridViewTextBoxColumn
    Friend WithEvents CodeSetCodePage As DataGridViewTextBoxColumn
    Friend WithEvents CodeSetEscape As DataGridViewTextBoxColumn
    Friend WithEvents btnProgramUp As Button
    Friend WithEvents btnProgramDn As Button
    Friend WithEvents IPTCDescription As DataGridViewTextBoxColumn
    Friend WithEvents IPTCValues As DataGridViewTextBoxColumn
    Friend WithEvents IPTCDefault As DataGridViewButtonColumn
    Friend WithEvents colProgName As DataGridViewTextBoxColumn
    Friend WithEvents colDescription As DataGridViewTextBoxColumn
    Friend WithEvents colPath As DataGridViewTextBoxColumn
    Friend WithEvents colPathButton As DataGridViewButtonColumn
    Friend WithEvents colParam As DataGridViewTextBoxColumn
    Friend WithEvents colClipboard As DataGridViewTextBoxColumn
    Friend WithEvents colFileDelimiter As DataGridViewComboBoxColumn
    Friend WithEvents colSaveMetaData As DataGridViewCheckBoxColumn
    Friend WithEvents colWait As DataGridViewCheckBoxColumn
    Friend WithEvents grpNet As GroupBox
    Friend WithEvents tlpLayoutNetwork As TableLayoutPanel
    Friend WithEvents labGroup As Label
    ''' <summary>
    ''' Despite its prefix, txtServerDel is declared as a Button, not a text box.
    ''' </summary>
    Friend WithEvents txtServerDel As Button
    Friend WithEvents txtDomain As WPTextBox
    Friend WithEvents labServer As Label
    Friend WithEvents btnServerAdd As Button
    Friend WithEvents txtServer As WPTextBox
    Friend WithEvents treeServer As TreeView

#Region " Variablendeklarationen (locale)"
#End Region

#Region " Eigenschaftsdeklarationen "

#End Region

#Region " Variablendeklarationen (friend) "
#End Region

#Region " Variablendeklarationen (private) "

    'Vorhandene Start-Vorgabe aktivieren?
    Private _NewStart As Boolean

    ''' <summary>
    ''' Shared and WithEvents, so one localization object serves every instance of the dialog, and
    ''' any handler bound to it with Handles must itself be Shared.
    ''' </summary>
    Friend Shared WithEvents _LocalizationBase As LanguageResourceBase
    ''' <summary>
    ''' Shared as well, so the culture name is one value across all dialog instances rather than one
    ''' per window.
    ''' </summary>
    Private Shared _CurrentCultureName As String

    ''' <summary>
    ''' Per-instance state: the container and path strings start as Nothing and the Boolean flags
    ''' start as False until assigned.
    ''' </summary>
    Private _AddressContainer As RenraRia.Data.Address.VCard.Container
    Private _AddressIntern As Boolean
    Private _AddressLastImportPath As String
    Private _AddressLastExportPath As String
    Private _AddressDefaultName As String
    Private _AddressDirty As Boolean
#End Region


#Region " Variablendeklarationen (protected) "

    ''' <summary>
    ''' Protected, so derived forms can read and set it; as an Integer it starts at 0, which is also
    ''' the first valid row index, so 0 alone does not show that no row was chosen.
    ''' </summary>
    Protected _CurrentRow As Integer
    ''' <summary>
    ''' Starts as Nothing until a grid is assigned, so readers must allow for no grid being
    ''' selected.
    ''' </summary>
    Protected _SelectedGrid As DataGridView

#End Region

End Class
