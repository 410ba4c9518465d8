''' <summary>
''' A search bar dialog that performs no search itself. Each edit of the text raises SearchText, and
''' the Back and Forward buttons raise Search with the current text and a direction flag (False for
''' back, True for forward), leaving the work to the listener. Stop, Escape and Enter all set
''' Cancel, close the form and then raise CloseDialog. The search box width is recomputed whenever
''' the status strip resizes, the status text changes or the form is first shown. The form turns
''' partly transparent while inactive.
''' </summary>
Public Class dlgFileSearch

#Region "Typen"
    Public Delegate Sub SearchTextEventHandler(ByVal SearchText As String)
    Public Delegate Sub SearchEventHandler(ByVal SearchText As String, ByVal Forward As Boolean)
    Public Delegate Sub CloseDialogEventHandler()
#End Region

#Region "Ereignisse"
    Public Event SearchText As SearchTextEventHandler
    Public Event Search As SearchEventHandler
    Public Event CloseDialog As CloseDialogEventHandler
#End Region

    Private WithEvents _TxtBox As TextBox
    Public Sub New(ByVal CustomRenderer As ToolStripRenderer)
        InitializeComponent()
        RenraRia.Dialog.Routinen.Graphics.GenerateBackgroundImageBarOS(Me.StatusStrip, Color.White)

        If (CustomRenderer IsNot Nothing) Then StatusStrip.Renderer = CustomRenderer
        ' Keeps the inner TextBox of the ToolStripTextBox in a WithEvents field so its
        ' PreviewKeyDown can reach the key handler below.
        _TxtBox = txtSearchText.TextBox
    End Sub

    Protected Overrides Sub OnShown(ByVal e As System.EventArgs)
        ' Shrinks both size limits by the strip's top offset before the base raises Shown; e.g.
        ' Top 20 with a minimum height of 60 gives 40.
        Dim n As Integer = Me.StatusStrip.Top
        If n > 0 Then
            Me.MinimumSize = New Size(Me.MinimumSize.Width, Me.MinimumSize.Height - n)
            Me.MaximumSize = New Size(Me.MaximumSize.Width, Me.MaximumSize.Height - n)
        End If
        MyBase.OnShown(e)
    End Sub

    Private Sub tsbStop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbStop.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
        ' Raised after Close, so listeners run once the form is already closing.
        RaiseEvent CloseDialog()
    End Sub

    Private Sub txtSearchText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSearchText.TextChanged
        Dim txt As ToolStripTextBox = DirectCast(sender, ToolStripTextBox)
        RaiseEvent SearchText(txt.Text)
        txt = Nothing
    End Sub

    Private Sub tsbBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbBack.Click
        RaiseEvent Search(Me.txtSearchText.Text, False)
    End Sub

    Private Sub tsbForward_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbForward.Click
        RaiseEvent Search(Me.txtSearchText.Text, True)
    End Sub

    Private Sub dlgFileSearch_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        Me.Opacity = 1
        Me.StatusStrip.Refresh()
    End Sub

    Private Sub dlgFileSearch_Deactivate(sender As Object, e As EventArgs) Handles MyBase.Deactivate
        Try
            Me.Opacity = 0.75
        Catch
        End Try
    End Sub

    Private Sub dlgFileSearch_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        StatusStringResize(sender, e)
        txtSearchText.Select()
        txtSearchText.Focus()
    End Sub

    Private Sub labFile_TextChanged(sender As Object, e As EventArgs) Handles StatusText.TextChanged
        StatusStringResize(sender, e)
    End Sub

    Private Sub StatusStringResize(ByVal sender As Object, ByVal e As EventArgs) Handles StatusStrip.Resize
        Dim w As Integer = Me.StatusStrip.DisplayRectangle.Size.Width
        ' Gives the text box whatever the buttons, status text and a 50-pixel margin leave; e.g.
        ' 500 − (3×25 + 100 + 50) = 275.
        w -= (tsbStop.Width + tsbBack.Width + tsbForward.Width + StatusText.Width + 50)
        txtSearchText.Size = New Size(w, txtSearchText.Height)
        Me.StatusStrip.Refresh()
    End Sub

    Private Sub _Textbox_KeyPreview(sender As Object, e As PreviewKeyDownEventArgs) Handles StatusStrip.PreviewKeyDown, _TxtBox.PreviewKeyDown, MyBase.PreviewKeyDown
        Select Case e.KeyData
            Case Keys.Escape
                Me.DialogResult = DialogResult.Cancel
                Me.Close()
                RaiseEvent CloseDialog()
            ' Enter closes the dialog exactly as Escape does, rather than starting a search.
            Case Keys.Enter
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Me.Close()
                RaiseEvent CloseDialog()
        End Select
    End Sub
End Class
