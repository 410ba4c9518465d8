''' <summary>
''' A choice dialog that shows an info text and keeps a path for opening later. The constructor sets
''' the height from the master layout's height plus padding, 3 extra pixels and the window frame
''' (Height minus ClientRectangle.Height). OnLoad puts shell icons on both buttons, the first only
''' if an executable exists in the application folder; each icon is disposed once turned into a
''' bitmap. The Explorer click wraps the path in delimiters when it contains a given character,
''' launches it through Shell minimized with focus, then End stops the whole application.
''' </summary>
Public Class frmProgrammChoice
    Private _Path As String

    Public Sub New(ByVal Info As String, ByVal RelPath As String)
        Me.InitializeComponent()
        Me._Path = RelPath
        Me.Hinweis.Text = Info
        'set back to correct size
        Me.Height = Me.tlpMaster.Size.Height + Me.Padding.Bottom + Me.Padding.Top + 3 + Me.Height - Me.ClientRectangle.Height
    End Sub

    Protected Overrides Sub OnShown(ByVal e As System.EventArgs)
        MyBase.OnShown(e)

    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        Dim thisicon As Icon
        'set icons
        If System.IO.File.Exists(Me.appView()) Then
            Dim sfi As ShellFileInfo = New ShellFileInfo(Me.appView(), ShellFileInfo.SHGetFileInfoConstants.Icon)
            thisicon = sfi.ShellIcon

            If Not (thisicon Is Nothing) Then
                Me.cmdIxteRioStart.Image = thisicon.ToBitmap
                thisicon.Dispose()
            End If
        End If

        thisicon = New ShellFileInfo(Environ(StringDecoder.DecodeString("ǿө֜ؿ،مٰڹߤߣݢۮݥ")) & StringDecoder.DecodeString(""), ShellFileInfo.SHGetFileInfoConstants.Icon).ShellIcon
        If Not (thisicon Is Nothing) Then
            Me.cmdWindowsExplorer.Image = thisicon.ToBitmap
            thisicon.Dispose()
        End If
    End Sub

    Private Sub cmdWindowsExplorer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdWindowsExplorer.Click
        Dim tmpPath As String = Me._Path
        If tmpPath.Contains(StringDecoder.DecodeString("!")) Then
            tmpPath = StringDecoder.DecodeString("#") & tmpPath & StringDecoder.DecodeString("#")
        End If
        Shell(Environ(StringDecoder.DecodeString("|ȠŲſȝ˞ͷͼҞӆԸؤڣۯݯ߃߅")) & StringDecoder.DecodeString("-ȜƗ") & tmpPath, AppWinStyle.MinimizedFocus)
        End
    End Sub

    Private Function appView() As String
        Return My.Application.Info.DirectoryPath & StringDecoder.DecodeString("%ȞŲƱȍ˓͖ͣ͡ΌҀӇփږ٭ڰ۸ܽݫݳݹݸݺޯ")
    End Function
End Class
