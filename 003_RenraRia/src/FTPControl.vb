Option Strict On
Option Explicit On
Option Infer On

#Region " Imports "

Imports RenraRia.Initialization
Imports RenraRia.Localization

#End Region

#Region " FTP "

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FTPControl
    Inherits System.Windows.Forms.UserControl
    Implements ILocalizationResource
    Implements RenraRia.DragAndDrop.DragAndDropInterface
    Implements Initable

#Region " Components "

    ''' <summary>
    ''' Required by the Windows Form Designer
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    <DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        ' The Finally block makes MyBase.Dispose run even when DisposeResources throws, so the
        ' base control is still torn down if cleanup fails.
        Try

            If disposing Then

                ' components may be Nothing, hence the null-conditional call. It is only disposed
                ' on the explicit path, never during finalization.
                components?.Dispose()

            End If

            ' Called with both True and False, so DisposeResources gets the flag to tell an
            ' explicit Dispose from finalization.
            FTPControlDispose(disposing)

        Finally

            MyBase.Dispose(disposing)

        End Try

    End Sub

#End Region

#Region " Controls "

#End Region

#Region " Variablen "

#Region " Abstract "

    Private _INI As INI.File

    Private _INIWork As INI.File

    ''' <summary>
    ''' Because of WithEvents, assigning a new connection object attaches the Handles methods to it
    ''' and detaches them from the old one. Setting the field to Nothing stops all further events
    ''' from the previous connection.
    ''' </summary>
    Private WithEvents _FTP As RenraRia.FTP

    Private _DownLoadDirectory As String

    ''' <summary>
    ''' Rectangle is a structure, so this field is never Nothing. Before it is first assigned it
    ''' holds Rectangle.Empty.
    ''' </summary>
    Private _dragBoxFromMouseDown As Drawing.Rectangle

    ''' <summary>
    ''' Zuständig für die 'DragOver-Expand'-Funktionalität.
    ''' </summary>
    Private _TreeViewExtensions As RenraRia.Dialog.Routinen.TreeView.WPTreeViewExtensions

#End Region

#Region " Localization "

    ''' <summary>
    ''' Shared, so one localization source is used by every FTPControl instance. Assigning a new
    ''' object here moves the Handles methods onto it and off the previous one for all instances at
    ''' once.
    ''' </summary>
    Private Shared WithEvents _LocalizationBase As LanguageResourceBase

    ''' <summary>
    ''' Also Shared, so the stored culture name is common to every instance rather than kept per
    ''' control.
    ''' </summary>
    Private Shared _CurrentCultureName As String

#End Region

#Region " Mouse Wheel Redirector "

#End Region

#Region " DragAndDrop "

    Private _DragDropTreeViewSelectedBefore As TreeNode

    Private _DragNode_tvFTP As TreeNode

#End Region

    Private _Node As TreeNode

#Region " ListView Width "

    ' Müssen Global gespeichert werden, da sonst zwischendurch photoVIEW()
    ' kurz startet und der Eventhandler von ApplicationLostFocus() die enteigneten '-1'
    ' Werte in die INI schreibt.

#End Region

#Region " SplitFTP SplitterDistance "

#End Region

    ''' <summary>
    ''' False until it is set.
    ''' </summary>
    Private _DoInit As Boolean

    Private _ToolTip As ToolTip

#End Region

End Class

#End Region
