' Declares the designer-created fields and per-instance state of a composite WinForms user
' control: tab pages, grid columns, a tooltip, move buttons and a gender combo box, plus a
' document, image size and JPEG settings, and an init flag. The localization resource and culture
' name are shared by every instance. Dispose releases the designer's component container before
' handing off to the base control.
#Region "Imports"

Imports Accord.IO
Imports WPCoreFramework
Imports RenraRia.Data.Address
Imports RenraRia.Data.Address.VCard
Imports RenraRia.System.Devices
Imports RenraRia.Windows.Forms
Imports RenraRia.Windows.Forms.WIA

#End Region

<System.ComponentModel.Description("VCardControl: Zusammengesetztes Control, mit dem man Visitenkarten nach dem VCard-Standard bearbeiten kann.")>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class VCardControl
    Inherits System.Windows.Forms.UserControl
    Implements RenraRia.Initialization.Initable, RenraRia.Localization.ILocalizationResource

    ''' <summary>
    ''' Holds designer components and is released in Dispose only when disposing is true.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    Friend WithEvents tpSummery As WPTabPage
    Friend WithEvents tpPerson As WPTabPage
    Friend WithEvents tpPrivate As WPTabPage
    Friend WithEvents tpWorkContact As WPTabPage
    Friend WithEvents tpNote As WPTabPage
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colName As DataGridViewTextBoxColumn
    Friend WithEvents colValue As DataGridViewTextBoxColumn
    Friend WithEvents ToolTip As ToolTip
    Friend WithEvents btnPrivateTelMove As ColorButton
    Friend WithEvents btnPrivateEMailMove As ColorButton
    Friend WithEvents btnWorkTelMove As ColorButton
    Friend WithEvents btnWorkEMailMove As ColorButton
    Friend WithEvents btnPersonEMailToWork As ColorButton
    Friend WithEvents btnPersonEMailToPrivate As ColorButton
    Friend WithEvents btnPrivateEMailMoveToPerson As ColorButton
    Friend WithEvents btnWorkEMailMoveToPerson As ColorButton
    Friend WithEvents cmbPersonGender As ComboBox

#Region "Events"

#If False Then ' repeat: declared in another file of this class
    ''' <summary>
    ''' The False condition keeps this block out of compilation, so the event is not declared twice.
    ''' </summary>
    <Description("Tritt auf, wenn sich die Daten in der Visitenkarte geändert haben.")>
    Public Event DataChanged As DataChangedEventHandler
#End If

#End Region

#Region "Membervariables"

    Private _VCard As Document
    ''' <summary>
    ''' Shared and WithEvents, so one resource instance serves all controls, and handlers bound to
    ''' its events are shared too.
    ''' </summary>
    Friend Shared WithEvents _LocalizationBase As RenraRia.Localization.LanguageResourceBase
    Private Shared _CurrentCultureName As String
    Private _MaxImagePixelSize As Integer
    Private _JPEGCompressionPercent As Integer
    ''' <summary>
    ''' Starts as False until assigned elsewhere.
    ''' </summary>
    Private _DoInit As Boolean

#End Region

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base Dispose run even if disposing the components throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
