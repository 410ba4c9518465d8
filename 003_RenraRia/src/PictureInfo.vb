' Declares the designer-side part of PictureInfo, a Windows Forms user control that shows picture
' metadata in two grids, Exif on the left and IPTC on the right, each with its own toolbar button
' names, image, grid and filter field. Its Dispose override releases the designer components
' before the filters, and the base disposal runs last whatever happens.
Option Strict On
Option Explicit On

Imports RenraRia.Initialization
Imports RenraRia.Localization

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class PictureInfo
	Inherits System.Windows.Forms.UserControl
	Implements Initable, ILocalizationResource

#Region "Events..."
	Public Event IsDirty As IsDirtyEventHandler
#End Region

	'UserControl überschreibt den Löschvorgang zum Bereinigen der Komponentenliste.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		' Both releases are skipped when disposing is False, because managed objects must not be
		' touched on the finalizer path.
		Try
			' components stays Nothing when the designer created no components, so it is checked
			' before use.
			If disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
			If disposing Then
				DisposeFilters(disposing)
			End If
		Finally
			' In Finally, so the base disposal always runs, even when components.Dispose or DisposeFilters
			' throws.
			MyBase.Dispose(disposing)
		End Try
	End Sub

	'Wird vom Windows Form-Designer benötigt.
	Private components As System.ComponentModel.IContainer

	Friend WithEvents Rating As Global.Rating
	Friend WithEvents colDescriptionLeft As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents colDataLeft As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents colDescriptionRight As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents ColDataRight As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents btnAFShow As ColorButton

#Region "Privates..."
	Private _ExifTranslate As ExifTranslateTags
	Private _Picture As RenraRia.Picture.Picture
	Private _FileName As String
	Private _IPTC As IPTC
	Private _Tiff As RenraRia.Picture.Tiff
	' Namen der Schaltflächen in den Werkzeugleisten über dem Exif- (links) und dem IPTC-Grid (rechts)
	Private Const tsExifVariable As String = "btnLeftEdit"
	''' <summary>
	''' The sort buttons are numbered across both toolbars in the same role order, 1 to 5 for Exif
	''' and 6 to 10 for IPTC, so a role's IPTC button number is its Exif number plus five, e.g.
	''' MoveDn is btnSort2 and btnSort7.
	''' </summary>
	Private Const tsExifMoveUp As String = "btnSort1"
	Private Const tsExifMoveDn As String = "btnSort2"
	Private Const tsExifDelIt As String = "btnSort3"
	Private Const tsExifSec As String = "btnSort4"
	Private Const tsExifVar As String = "btnSort5"
	Private Const tsExifHideShow As String = "tsbExif"
	Private Const tsIptcVariable As String = "btnRightEdit"
	Private Const tsIptcMoveUp As String = "btnSort6"
	Private Const tsIptcMoveDn As String = "btnSort7"
	Private Const tsIptcDelIt As String = "btnSort8"
	Private Const tsIptcSec As String = "btnSort9"
	Private Const tsIptcVar As String = "btnSort10"
	Private Const tsIptcHideShow As String = "tsbIPTC"
	Private _ViewINI As INI.FileBase
	Private _EscapeSequences() As EscapeSequence
	Private _ExifPicture As Image
	Private _IPTCPicture As Image
	''' <summary>
	''' Both grids use the same ExifDetailGrid type, so the IPTC side shares the Exif grid class.
	''' </summary>
	Private _ExifGrid As ExifDetailGrid
	Private _IPTCGrid As ExifDetailGrid
	Private _Dirty As Boolean
	Private _staDPI_ContextMenu As RenraRia.ContextMenu.EditContextMenu
#End Region

#Region "Shared Privates..."
	' Localization
	Friend Shared WithEvents _LocalizationBase As LanguageResourceBase
	''' <summary>
	''' Shared, like _LocalizationBase, so every PictureInfo instance sees one culture name and one
	''' localization resource.
	''' </summary>
	Private Shared _CurrentCultureName As String
#End Region

#Region "Protected Variables..."
#End Region

#Region "Hidden"

#Region "Mouse down/up hack for DataGridViews"
	Private _ActiveGrid4Event As DataGridView
	Private _ActiveGridCurrentCell As Point
#End Region

#End Region

	Private _DoInit As Boolean
	Private _InitHotTracking As Boolean
	Private _InitToggleFullRowClick As Boolean

	Private _LeftFilter As GridFilter
	Private _RightFilter As GridFilter

End Class
