' Partial Windows Forms window that implements ILocalizationResource and keeps class-wide state in
' Shared fields: a culture name and the list of 3D picture file filters. Its Dispose override
' releases the designer's component container before the base form cleans up.
#Region "Imports"

Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports Accord.Vision

Imports RenraRia.Initialization
Imports RenraRia.Localization
Imports RenraRia.Picture
Imports RenraRia.Taskbar

#End Region

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmStereo
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

#Region "Declarations"

#Region "Localization"

    ''' <summary>
    ''' Shared, so every instance of this form reads and writes the same culture name.
    ''' </summary>
    Private Shared _CurrentCultureName As String

#End Region

    ''' <summary>
    ''' List of all known file filters for 3D pictures
    ''' </summary>
    Private Shared _3DFilter() As String
#End Region

#Region "Properties"

#End Region

#Region "API"
    'API Function SendMessage()
    Private Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
#End Region

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are released only on an explicit Dispose call, and only if the container
            ' exists.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Placed in Finally so the base form is disposed even when disposing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
