Imports System.ComponentModel
Imports RenraRia.Data.Address.VCard
Imports RenraRia.Dialog.Routinen.Controls.Grid
Imports RenraRia.Dialog.Routinen.Graphics
Imports RenraRia.Localization

Partial Public Class VCardControl

  Inherits UserControl

  Implements RenraRia.Initialization.Initable, ILocalizationResource

#Region "Member"

  Private WithEvents txtWorkPostalCode As WPTextBox
  Private WithEvents txtWorkCity As WPTextBox
  Private WithEvents txtWorkAddressAdditionalInfo As WPTextBox
  Private WithEvents txtWorkPostOfficeBox As WPTextBox
  Private WithEvents txtWorkCountry As WPTextBox
  Private WithEvents txtWorkOrganizationName As WPTextBox
  Private WithEvents txtWorkTitle As WPTextBox
  Private WithEvents txtWorkSection As WPTextBox
  Private WithEvents txtWorkOffice As WPTextBox
  Private WithEvents imgWorkLogo As PictureBox
  Private WithEvents txtWorkPosition As WPTextBox
  Private WithEvents imgSumLogo As PictureBox
  Private WithEvents txtWorkParcelLabel As WPTextBox
  Private WithEvents btnWorkParcelLabel As Button
  Private WithEvents labUpdate As Label
  Private WithEvents labVersion As Label
  Private WithEvents txtPersonGenderInfo As WPTextBox
  Private WithEvents txtPersonGroup As WPTextBox
  Private WithEvents txtWorkState As WPTextBox

  ''' <summary>
  ''' True only while SetTabulator fills a tab page from the document; the Finally block there
  ''' resets it even when filling throws.
  ''' </summary>
  Private _Intern As Boolean = False
  ''' <summary>
  ''' Set by MarkDirty, which raises DataChanged only on the step from False to True; the Dirty,
  ''' VCard and Contact setters clear it again.
  ''' </summary>
  Private _Dirty As Boolean = False
  ''' <summary>
  ''' The Mode setter acts only when the new value differs, so the starting VCard mode never runs
  ''' its enabling branch.
  ''' </summary>
  Private _Mode As ControlMode = ControlMode.VCard

  Private _LastBounds As Rectangle = Rectangle.Empty
  Private _PrivateTelIntern As Boolean = False
  ''' <summary>
  ''' True while the work telephone handlers set the check boxes and the type box themselves; the
  ''' CheckedChanged and type handlers then do not write back to the selected list item.
  ''' </summary>
  Private _WorkTelIntern As Boolean = False
  Private _GenderDirty As Boolean = False
  Private _InitHotTracking As Boolean = True
  Private _InitToggleFullRowClick As Boolean = True

  Private Shared ReadOnly _ResourceClassName As String = ""
  ''' <summary>
  ''' Shared and filled once at type initialization. It must stay declared after _ResourceClassName,
  ''' because shared initializers run in textual order and GetResourceFromClass reads that name.
  ''' Later culture changes replace this array for every instance.
  ''' </summary>
  Private Shared _Resources As String() = GetResourceFromClass()

#End Region

#Region "Ereignisse"

  ''' <summary>
  ''' Raised by MarkDirty only for the first change after Dirty was cleared, not for every edit.
  ''' </summary>
  <Description("Zeigt an, dass Daten geändert wurden.")>
  Public Event DataChanged As DataChangedEventHandler

#End Region

#Region "Konstruktor"

  Public Sub New()
    InitializeComponent()
    lstPersonEMail.DrawMode = DrawMode.OwnerDrawFixed
    ' The three summary sections take their header text by position from _Resources 0 to 2; only
    ' their colours differ.
    With dgvSummary.Sections.Add("", _Resources(0)).HeaderRow
      .ForeColor = Color.Black
      .BackColor = Color.GreenYellow
      .Text3D = Text3DDirection.LowerRight
    End With
    With dgvSummary.Sections.Add("SŬɰͪ", _Resources(1)).HeaderRow
      .ForeColor = Color.Black
      .BackColor = Color.Yellow
      .Text3D = Text3DDirection.LowerRight
    End With
    With dgvSummary.Sections.Add("", _Resources(2)).HeaderRow
      .ForeColor = Color.Black
      .BackColor = Color.SkyBlue
      .Text3D = Text3DDirection.LowerRight
    End With
    ' Ten entries, _Resources 4 through 13, go into one array that both telephone type boxes
    ' share. The index cases 0 to 4 in the type handler therefore refer to entries 4 to 8.
    Dim h(9) As String
    Array.Copy(_Resources, 4, h, 0, h.Length)
    With cmbPrivateTelType
      Try
        ' The Finally block makes EndUpdate and ResumeLayout run even if AddRange throws, so the
        ' box is not left suspended.
        .SuspendLayout()
        .BeginUpdate()
        .Items.Clear()
        .Items.AddRange(h)
      Finally
        .EndUpdate()
        .ResumeLayout()
      End Try
    End With
    With cmbWorkTelType
      Try
        .SuspendLayout()
        .BeginUpdate()
        .Items.Clear()
        .Items.AddRange(h)
      Finally
        .EndUpdate()
        .ResumeLayout()
      End Try
    End With
    With cmbPersonGender
      Try
        .SuspendLayout()
        .BeginUpdate()
        .Items.Clear()
        ' The gender choices are _Resources 14 to 18, in this order.
        .Items.AddRange(New String() {_Resources(14), _Resources(15), _Resources(16), _Resources(17), _Resources(18)})
      Finally
        .EndUpdate()
        .ResumeLayout()
      End Try
    End With
  End Sub

#End Region

End Class
