Imports RenraRia.File
Imports RenraRia.Localization

Partial Public Class dlgFileProperties
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

#Region "Controls"

#End Region

#Region "Fields"

    ' Used for databinding
    Private _Items As New List(Of _ItemInfo)

    Private WithEvents txtFileName As WPTextBox

    ' Constant fields
    Private Shared ReadOnly _ResourceClassName As String = qi.gdo("")

    ' Shared static fields
    Private Shared _Resources() As String = LoadLocalizedResources()

    ''' <summary>
    ''' One CheckState per AttributeFlag name; VB array bounds are inclusive, so Length - 1 gives
    ''' exactly one slot per flag.
    ''' </summary>
    Private SettedAttributes(System.Enum.GetNames(GetType(AttributeFlag)).Length - 1) As CheckState

    Private _Dirty As Boolean = False

#End Region

#Region "Constructor(s)"

    ''' <summary>
    ''' InitializeComponent must run first so the designer controls exist before anything else in
    ''' the form touches them.
    ''' </summary>
    Public Sub New(paths() As FileSystemInfo)
        Me.InitializeComponent()

        _Path = paths

    End Sub

#End Region

End Class
