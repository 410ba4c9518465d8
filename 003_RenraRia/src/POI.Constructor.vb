' Sets up the point-of-interest dialog for a thumbnail view. The constructor builds the designer
' controls and takes the text boxes inside the radius and height numeric controls. It then reads
' formatting sequences, restores saved window settings, and disables GPS reading when the view has
' no focused file. _LoadingData is True only while the controls and text boxes are being created.
Imports WPMedia.WindowsAPI
Imports RenraRia
Imports RenraRia.Localization
Imports RenraRia.Configuration
Imports RenraRia.File
Imports System.ComponentModel

''' <summary>
''' Point of interest dialog window
''' </summary>
Partial Public Class POI
	Inherits System.Windows.Forms.Form
	Implements ILocalizationResource

#Region "Controls"

#End Region

#Region "Class variables"

    Protected _Dirty As Boolean = False
	Protected WithEvents _FileView As Thumbnail.View
    Private WithEvents _txtHeight As System.Windows.Forms.TextBox
    Private WithEvents _txtRadius As System.Windows.Forms.TextBox
    Private WithEvents _WinProperty As Initialization.InitClasses
    Private _MouseEnterFlag As Boolean = False
    Protected _ActionAbort As Boolean = False
    Protected _LoadingData As Boolean = False

    Private Shared ReadOnly _ResourceClassName As String = "WPMedia.Resources"

#End Region

#Region "Resource control"

    ''' <summary>
    ''' Filled once by LoadResources and shared by every dialog instance.
    ''' </summary>
    Private Shared _Resources As String() = LoadResources()

#End Region

#Region "Class properties"


#End Region


#Region "Events"


#End Region

#Region "Flags"


#End Region


#Region "Initialization"

	''' <summary>
	''' New instance of the class.
	''' </summary>
		Public Sub New(FileView As Thumbnail.View)

            _LoadingData = True

            ' Add any initialization after the InitializeComponent() call.
            Me.InitializeComponent()

            ' Text boxes
            _txtRadius = GetTextbox(numRadius)
            _txtHeight = GetTextbox(numHeight)

            ' Cleared before the view is stored and before the window settings load, so it is
            ' already False during those later steps.
            _LoadingData = False


            _FileView = FileView


            _EscapeSequences = PictureInfo.ReadSequences()         ' Read formatting sequences


            StatusStrip.RenderMode = ToolStripRenderMode.ManagerRenderMode


            ' Window position
            _WinProperty = New Initialization.InitClasses(Me, AppFunctions.PropertyFile, "", Nothing)

            _WinProperty.Add(chkAddWithDistance)

        _WinProperty.Load()

            Dim FocusedInfo As Thumbnail.PictureInfo = Nothing
            ' FocusedInfo is not read afterwards; only whether the returned file is Nothing
            ' decides if btnReadGPS stays enabled.
            Dim FocusedFile As RenraRia.File.FileInfo = _FileView.GetFileFocus(FocusedInfo)
            If FocusedFile Is Nothing Then
                btnReadGPS.Enabled = False
            End If

            With HelpProvider
                .HelpNamespace = AppFunctions.HelpProvider()
            End With

		End Sub

#End Region


End Class
