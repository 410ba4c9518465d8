''' <summary>
''' Choose Programm
''' </summary>
Public Class frmProgrammChoice

#Region "Properties"
    ''' <summary>
    ''' Target path passed to the shell command when the Explorer button is clicked; set once in the
    ''' constructor.
    ''' </summary>
    Private _Path As String
#End Region

#Region "Implements"
    Public Sub New(hint As String, Path As String)
        InitializeComponent()
        _Path = Path
        Hinweis.Text = hint
        ' Sizes the form so the client area fits the layout panel plus top and bottom padding and
        ' 3 pixels, then adds back the title bar and borders, measured as window height minus
        ' client height.
        Me.Height = tlpMaster.Size.Height + Me.Padding.Bottom + Me.Padding.Top + 3 + Me.Height - Me.ClientRectangle.Height
    End Sub

    ''' <summary>
    ''' Only forwards to the base class; nothing extra happens on first display.
    ''' </summary>
    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Uses the shell icon of the running executable as the start button image; the icon is
        ' disposed once converted to a bitmap.
        Dim fileIcon As System.Drawing.Icon = RenraRia.File.FileIcon.GetDefaultIcon(System.Reflection.Assembly.GetExecutingAssembly().Location, ShellFileInfo.SHGetFileInfoConstants.SHGFI_ICON, "", 0, Nothing, "", -1)
        If fileIcon IsNot Nothing Then
            cmdIxteRioStart.Image = fileIcon.ToBitmap()
            fileIcon.Dispose()
        End If
        fileIcon = RenraRia.File.FileIcon.GetDefaultIcon(Environ("") & "", ShellFileInfo.SHGetFileInfoConstants.SHGFI_ICON, "", 0, Nothing, "", -1)
        If fileIcon IsNot Nothing Then
            cmdWindowsExplorer.Image = fileIcon.ToBitmap()
            fileIcon.Dispose()
        End If
    End Sub
#End Region

#Region "Events"
    Private Sub Choose(sender As Object, e As EventArgs) Handles cmdWindowsExplorer.Click
        Dim target As String = _Path
        If target.Contains("") Then
            target = "" & target & ""
        End If
        ' Starts the process in a minimized, focused window without waiting for it, then End stops
        ' the whole application at once, skipping form closing events.
        Shell(Environ("") & "" & target, AppWinStyle.MinimizedFocus, False, -1)
        End
    End Sub

#End Region


End Class
