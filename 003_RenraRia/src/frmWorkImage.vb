Option Strict On
Option Explicit On
Option Infer Off

Imports RenraRia.Initialization.Enums
Imports RenraRia.Localization
Imports RenraRia.Picture
Imports RenraRia.Picture.ColorProfile.CMS
Imports RenraRia.Dialog.Filedialog
Imports RenraRia.Dialog.Routinen.Controls.Cursor
Imports RenraRia.Picture.ColorProfile.CMS.CMSEnum

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmWorkImage
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' The component container is released only on an explicit Dispose, because on the
            ' finalizer path it may already have been finalized.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            ' ReleaseSourceBitmap runs on both the Dispose and the finalizer paths. It has to cope
            ' with disposing being False, when other managed objects may already be finalized and
            ' must not be touched.
            ReleaseSourceBitmap(disposing)
        Finally
            ' This sits in Finally so the base form still releases its handle when disposing the
            ' components or the work data throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Protected _INI As INI.FileBase
    Protected _Init As RenraRia.Initialization.InitClasses
    Protected _SourceImage As Bitmap
    Protected _SourceBitmapSource As System.Windows.Media.Imaging.BitmapSource
    Protected _Picture As RenraRia.Picture.Picture
    Protected _SourceBitmap As CMSBitmapData
    Protected _SourcePixelFormat As LCMSPixelFormat
    Protected _WorkImage As CMSBitmapData
    Protected _ViewImage As CMSBitmapData
    Protected _HistogrammImageSrc As CMSBitmapData
    Protected _Dirty As Boolean
    Protected ViewRectangle As Rectangle
    Protected SourceRectangle As Rectangle
    Protected _Intern As Boolean
    Protected _WaitCursor As WaitCursor
    ''' <summary>
    ''' Windows Forms controls may not be accessed directly from this thread. Any update to them has
    ''' to be marshalled back to the UI thread.
    ''' </summary>
    Protected _LoadThread As Threading.Thread
    Protected _Histogramm As RenraRia.Picture.Histogram

    Protected _SuspendLoad As Boolean
    ''' <summary>
    ''' This field is Shared, so it holds one value for all instances of the form, the same as the
    ''' localization resource.
    ''' </summary>
    Private Shared _CurrentCultureName As String
    Protected _WorkINI As INI.FileBase
    Protected _WorkINIPath As String
    Private _LastContrastValue As Decimal
    Protected _FigureName As String

End Class
