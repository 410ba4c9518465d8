' Partial form class that holds the form's controls and fields: color buttons, a help provider, a
' thumbnail view and manager, and two ViewPicture fields each paired with a Rectangle. Its Dispose
' override releases the designer component container before the base form is disposed.
Imports System.ComponentModel
Imports RenraRia.Localization

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmTimeSerialEdit
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' The container is released only when called with disposing True, and only if
            ' components was ever created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Placed in Finally so the base form is disposed even if disposing the container
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnFilterModelDestination As ColorButton
    Friend WithEvents btnFilterArtistReference As ColorButton
    Friend WithEvents btnFilterMakeReference As ColorButton
    Friend WithEvents btnFilterModelReference As ColorButton
    Friend WithEvents btnViewDestination As ColorButton
    Friend WithEvents btnViewReference As ColorButton
    Friend WithEvents HelpProvider As System.Windows.Forms.HelpProvider

#Region "Properties"
    Private WithEvents _FileSource As Thumbnail.View
    Private WithEvents _ThumbManager As Thumbnail.Manager
    Private _DiffSource As DateTime

    Private WithEvents _ViewDestination As ViewPicture
    Private _ViewRectangleDestination As Rectangle
    Private WithEvents _ViewReference As ViewPicture
    Private _ViewRectangleReference As Rectangle
    ''' <summary>
    ''' Shared, so one resource instance and its events serve every instance of this form.
    ''' </summary>
    Private Shared WithEvents _LocalizationBase As LanguageResourceBase
#End Region
#Region "Sub and Functions"
    Private Shared _CurrentCultureName As String
#End Region
End Class
