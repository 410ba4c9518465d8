#Region " Option Statements "

Option Strict On
Option Explicit On
Option Infer Off

#End Region

#Region " Imports "

Imports RenraRia.Localization

#End Region


''' <summary>
''' Hilfe zum Gestalten von Bildvorlagen
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class dlgFigureHelper : Inherits System.Windows.Forms.Form

  Implements ILocalizationResource

#Region " Controls "

  ''' <summary>
  ''' Container for non-visual components such as the help provider and tooltip; it may stay Nothing
  ''' when none was created, which Dispose checks before use.
  ''' </summary>
  Private components As System.ComponentModel.IContainer

  ''' <summary>
  ''' WithEvents lets methods attach to these controls with Handles clauses, and assigning a new
  ''' control to a field moves those handlers to it.
  ''' </summary>
  Friend WithEvents tlpMaster As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents tlpButtons As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents OK_Button As ColorButton
  Friend WithEvents Cancel_Button As ColorButton
  Friend WithEvents tabControl As AlleTro
  Friend WithEvents tabPicture As WPTabPage
  Friend WithEvents tabFrame As WPTabPage
  Friend WithEvents labFontColor As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents labCount As System.Windows.Forms.Label
  Friend WithEvents numCount As System.Windows.Forms.NumericUpDown
  Friend WithEvents labFormat As System.Windows.Forms.Label
  Friend WithEvents cmbFormat As System.Windows.Forms.ComboBox
  Friend WithEvents chkFormatImageOrElement As System.Windows.Forms.CheckBox
  Friend WithEvents labArrange As System.Windows.Forms.Label
  Friend WithEvents cmbArrange As System.Windows.Forms.ComboBox
  Friend WithEvents chkFrame As System.Windows.Forms.CheckBox
  Friend WithEvents chkPasspartout As System.Windows.Forms.CheckBox
  Friend WithEvents chkDateTimeOriginal As System.Windows.Forms.CheckBox
  Friend WithEvents chkDateWithShadow As System.Windows.Forms.CheckBox
  Friend WithEvents chkCopyrightText As System.Windows.Forms.CheckBox
  Friend WithEvents tlpFrame As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents labColor As System.Windows.Forms.Label
  Friend WithEvents cmbFrameColor As WPColorComboBox
  Friend WithEvents labFrameType As System.Windows.Forms.Label
  Friend WithEvents cmbFrameType As System.Windows.Forms.ComboBox
  Friend WithEvents labFrameWidth As System.Windows.Forms.Label
  Friend WithEvents numFrameWidth As System.Windows.Forms.NumericUpDown
  Friend WithEvents labPassepartoutcolor As System.Windows.Forms.Label
  Friend WithEvents cmbPassepartoutColor As WPColorComboBox
  Friend WithEvents labPassepartoutWidth As System.Windows.Forms.Label
  Friend WithEvents numPassepartoutWidth As System.Windows.Forms.NumericUpDown
  Friend WithEvents labFrameSubType As System.Windows.Forms.Label
  Friend WithEvents cmbFrameSubType As System.Windows.Forms.ComboBox
  Friend WithEvents labUnit As System.Windows.Forms.Label
  Friend WithEvents cmbUnit As System.Windows.Forms.ComboBox
  Friend WithEvents tlpOrientation As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents radOrientationLandscape As System.Windows.Forms.RadioButton
  Friend WithEvents radOrienationPortrait As System.Windows.Forms.RadioButton
  Friend WithEvents labInsertion As System.Windows.Forms.Label
  Friend WithEvents cmbImageFormat As System.Windows.Forms.ComboBox
  Friend WithEvents labDistance As System.Windows.Forms.Label
  Friend WithEvents numDistance As System.Windows.Forms.NumericUpDown
  Friend WithEvents HelpProvider As System.Windows.Forms.HelpProvider
  Friend WithEvents labDateFontSize As System.Windows.Forms.Label
  Friend WithEvents numDateFontSize As System.Windows.Forms.NumericUpDown
  Friend WithEvents labCopyrightFontSize As System.Windows.Forms.Label
  Friend WithEvents numCopyrightFontSize As System.Windows.Forms.NumericUpDown
  Friend WithEvents labDateTimeFont As System.Windows.Forms.Label
  Friend WithEvents cmbDateFont As WPComboBox
  Friend WithEvents labCopyrightFont As System.Windows.Forms.Label
  Friend WithEvents cmbCopyrightFont As WPComboBox
  Friend WithEvents labDateColor As System.Windows.Forms.Label
  Friend WithEvents cmbDateColor As WPColorComboBox
  Friend WithEvents labCopyrightColor As System.Windows.Forms.Label
  Friend WithEvents cmbCopyrightColor As WPColorComboBox
  Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
  Friend WithEvents chkPrintByEmptyElement As System.Windows.Forms.CheckBox

#End Region

#Region " Dekl. "

  ''' <summary>
  ''' Protected so derived dialogs can read and replace it; it is Nothing until assigned.
  ''' </summary>
  Protected _BaseFigure As WPImage.BaseItem
  Protected _WinInit As RenraRia.Initialization.InitClasses

  ''' <summary>
  ''' Shared, so one localization object serves every instance of the dialog, and assigning it from
  ''' one instance changes it for all.
  ''' </summary>
  Friend Shared WithEvents _LocalizationBase As LanguageResourceBase

  ''' <summary>
  ''' Kulturinfo-Name
  ''' </summary>
  Private Shared _CurrentCultureName As String

#Region " User's "

  ''' <summary>
  ''' Formatdefinition 1 = Höhe, 2= Breite (0=Format ist eine Gruppe), 3 = Einheit
  ''' </summary>
  Protected _UserFormat As Tuple(Of Double, Double, WorldUnit)

#End Region

#End Region

  ''' <summary>
  ''' The debugger steps over this method instead of stopping inside it.
  ''' </summary>
  <System.Diagnostics.DebuggerNonUserCode()>
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    ' Try/Finally makes sure the base form is disposed even if disposing the container throws.
    Try
      ' When disposing is False the call comes from the finalizer, where other managed objects
      ' must not be touched, so the container is only released on an explicit Dispose.
      If disposing AndAlso components IsNot Nothing Then
        components.Dispose()
      End If
    Finally
      ' The base form releases its window handle and disposes its child controls.
      MyBase.Dispose(disposing)
    End Try
  End Sub

End Class
