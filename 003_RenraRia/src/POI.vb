Imports AdvancedDialogs
Imports Accord.Vision.Detection
Imports RenraRia.Localization
Imports RenraRia.Generic
Imports RenraRia.Grid
Imports RenraRia.Initialization
Imports RenraRia.Controls

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class POI
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base form is always disposed, even if disposing the
        ' designer components throws.
        Try
            ' components stays Nothing when the designer created no components. disposing is False
            ' on the finalizer path, where other managed objects must not be touched.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnPOIEdit As System.Windows.Forms.Button
    Friend WithEvents btnSerialSet As ColorButton
    Friend WithEvents btnSearchSet As ColorButton
    Friend WithEvents HelpProvider As System.Windows.Forms.HelpProvider

    Protected _EscapeSequences As EscapeSequence()
    Protected _ActiveEscapeSequence As EscapeSequence
    ''' <summary>
    ''' This is Shared, so every POI window uses the same localization base. Replacing it affects
    ''' all open instances.
    ''' </summary>
    Friend Shared WithEvents _LocalizationBase As RenraRia.Localization.LanguageResourceBase
    ''' <summary>
    ''' This is Shared like _LocalizationBase, so its value is kept across instances and is not
    ''' reset when a new window is created.
    ''' </summary>
    Private Shared _CurrentCultureName As String

    Private _BatchView As Batch.View
    Private _SearchView As Search.Formular

End Class
