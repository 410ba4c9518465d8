Imports System.ComponentModel
Imports System.Text
Imports RenraRia.Initialization
Imports RenraRia.Picture.XMP
Imports System.Threading
Imports RenraRia.Localization

''' <summary>
''' ViewPicture
''' </summary>
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class ViewPicture
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource

    'Erforderlich für den Windows Form-Designer
    Private components As System.ComponentModel.IContainer

#Region "Member-Variables"

    Private mv_WinProperty As InitClasses
#End Region

#Region "Properties"
    Private _XMP As RenraRia.Picture.XMP.Document
    Private _Picture As RenraRia.Picture.Picture
    Private _ReadOnly As Boolean

    ''' <summary>
    ''' Nummer des Dreibeins
    ''' </summary>
    Private _3DIndex As Integer
    ''' <summary>
    ''' Windows Forms controls may only be touched from the thread that created them. Code running
    ''' on this thread has to reach the UI through Invoke or BeginInvoke.
    ''' </summary>
    Private _ViewThread As System.Threading.Thread
    Private _Title As String
    Private _MarkPen As Pen
    Private _MarkBrush As Brush
    Private _MarkColor As Color
    Private _AFGoodPen As Pen
    Private _AFBadPen As Pen
    Private _AFPreDefinedGoodPen As Pen
    Private _AFPreDefinedBadPen As Pen
    Private _FacePen As Pen
    Private _FacePenMWG As Pen
    Private _PetPenMWG As Pen
    Private _BarCodePen As Pen
    Private _RegionPenMWG As Pen
    Private _RotateAngle As Integer
    ''' <summary>
    ''' Because the field is WithEvents, assigning a new dialog detaches the Handles methods from
    ''' the old one and attaches them to the new one. Setting it to Nothing detaches them.
    ''' </summary>
    Private WithEvents _dlgMWGRegion As dlgMWGRegion
    ''' <summary>
    ''' Protected, unlike the fields around it, so derived forms can read and set it.
    ''' </summary>
    Protected _MWG_AFFieldsEditable As Boolean
    Private _INIProperty As INI.FileBase
    Private _Sequences() As EscapeSequence
    ''' <summary>
    ''' Shared means one instance for every ViewPicture window, so replacing it changes the source
    ''' for all open windows at once.
    ''' </summary>
    Private Shared WithEvents _LocalizationBase As LanguageResourceBase
    ''' <summary>
    ''' Shared like the field above, so it holds one culture name for all windows.
    ''' </summary>
    Private Shared _CurrentCultureName As String
    Private _AFDataIntern As Boolean
    Private _Intern As Boolean
    Private _ResizeType As ResizeType
    Private _ResizingByMouse As Boolean
    Private _InternGroup As Boolean
    Private _XMLRegionUpdateMethod As Action
    Private _DrawElement As String
    Private _SaveDir As String
    Protected _Dirty As ChangeType
    Private _SaveAction As Boolean
    ''' <summary>
    ''' This Windows Forms timer raises Tick on the UI thread, so its handler may touch controls
    ''' directly. Reassigning the field rewires its Handles methods.
    ''' </summary>
    Private WithEvents SaveTimer As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Exif-Daten des angezeigten Bildes (Nothing ohne Exif).
    ''' </summary>
    Private _Exif As RenraRia.Picture.Tiff
    ''' <summary>
    ''' TopMost des Fensters, solange eine Meldung über ihm steht.
    ''' </summary>
    Private _TopMost As Boolean

    ' Einstellungen: Abschnitt für gespiegelte AF-Felder je Kamera, Schlüssel "Hersteller/Modell/".
    Private Const _AFMirrorSection As String = "AFDataMirrorVertical"
    Private Const MOD_STRING As String = _AFMirrorSection
    Private Const MOD_AUTHOR As String = "IxteRio"
    Private Const _KeySeparator As String = "/"
    Private Shared ReadOnly _FormFeed As String = ChrW(12)
    Private Shared ReadOnly _VerticalTab As String = ChrW(11)
    ' Einstellungen des Fensters: Schlüssel für Stift, Schriftgröße und Schrift der Bearbeitung.
    Private Const _PenWidthKey As String = "WorkPenWidth"
    Private Const _FontSizeKey As String = "WorkFontSize"
    Private Const _FontKey As String = "WorkFont"
    ' Namen der Figuren: MWG-Regionen beginnen mit _MWGMarkerPrefix (so auch in ImageView_FigureReady).
    Friend Const _MWGMarkerPrefix As String = "NŕɆ"
    Private Const _InternalName As String = _MWGMarkerPrefix & "1"
    Private Const TAG_NAME_MARKER As String = "Marker"
    Private Const _AFFigureName As String = "AF"
    Private Const _FaceFigureName As String = "Face"

    ''' <summary>
    ''' Namen der Figuren, die die Ansicht selbst anlegt.
    ''' </summary>
    Private NotInheritable Class Tags
        ''' <summary>Exif-SubjectArea: die Figur ohne Namen (siehe NewRegion, Save).</summary>
        Public Const ExifSubjectArea As String = ""
        ''' <summary>_DrawElement beim Zeichnen der SubjectArea.</summary>
        Public Const NonEditableFigure As String = ""
        Public Const MWG_AF_Points As String = _MWGMarkerPrefix & "AF"
        Public Const MWG_AF_Figure As String = _MWGMarkerPrefix & "AF1"
    End Class

    ''' <summary>
    ''' Titel der Informationsmeldungen.
    ''' </summary>
    Private ReadOnly Property CAPTION_INFORMATION As String
        Get
            Return _Resources(ResourceIndex.TitleDisplayInformation)
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Both declarations bind to SendMessageA, so any string data is marshalled as ANSI, not
    ''' Unicode. VB picks the overload from the type of lParam: an Integer here, or a StringBuilder
    ''' below.
    ''' </summary>
    Private Declare Ansi Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    ''' <summary>
    ''' The StringBuilder overload lets the window write text back into the buffer the caller
    ''' supplies. Its Capacity must be set large enough before the call, and the text arrives as
    ''' ANSI because of the Ansi declaration.
    ''' </summary>
    Private Declare Ansi Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As StringBuilder) As Integer

    ''' <summary>
    ''' The debugger steps over this method instead of stopping in it.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes the base Dispose run even when disposing the designer components
        ' throws, so the form's own handle is still released.
        Try
            ' When disposing is False the call comes from the finalizer, and other managed objects
            ' must not be touched. The components field is Nothing when the designer created no
            ' components.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
