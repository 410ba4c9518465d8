' Builds part of a folder-tree user control that wraps a TreeView and reports which kind of node
' the user selected. Selecting a node either raises NoFolder at once or starts a worker thread
' that marshals back to the UI thread to raise ChangeFolder. A shared logging sink receives trace
' text from all instances. Status and path-selection calls from any thread are routed onto the UI
' thread through Invoke.
Imports System.ComponentModel
Imports System.Drawing
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports RenraRia.Initialization
Imports RenraRia.Dialog.DialogErg
Imports RenraRia.Dialog.Routinen
Imports RenraRia.IO.FileSystem

Partial Public Class DirView
    Inherits UserControl
    Implements Initable
    Implements RenraRia.Localization.ILocalizationResource




#Region "Design"
    ''' <summary>
    ''' DefaultValue only tells the designer which value need not be serialized; it does not
    ''' initialise the field.
    ''' </summary>
    <Category("Behavior")>
    <Description("Legt fest, ob gelöschte Verzeichnisse in den Papierkorb gelöscht werden.")>
    <DefaultValue(GetType(Boolean), "True")>
    Public Property RecycleFiles As Boolean
        Get
            Return _RecycleFiles
        End Get
        Set(value As Boolean)
            _RecycleFiles = value
        End Set
    End Property

    ''' <summary>
    ''' The inner TreeView is recoloured before the base raises BackColorChanged, so handlers
    ''' already see the tree in the new colour.
    ''' </summary>
    Protected Overrides Sub OnBackColorChanged(e As EventArgs)
        TreeView.BackColor = Me.BackColor
        MyBase.OnBackColorChanged(e)
    End Sub

    Protected Overrides Sub OnForeColorChanged(e As EventArgs)
        TreeView.ForeColor = Me.ForeColor
        MyBase.OnForeColorChanged(e)
    End Sub

#End Region

    ''' <summary>
    ''' Aktualisiert die Baumansicht und den TreeView-Knoten, sobald wieder auf das Steuerelement geklickt wird.
    ''' </summary>
    Public Sub RefreshOnNextMouseClick()
        _RefreshOnNextMouseClick = True
    End Sub

#Region "Design"

    ''' <summary>
    ''' The loop body runs at most once, because it assigns the field that its condition compares
    ''' against. Showing the button lets column 0 auto-size to the button, and hiding it collapses
    ''' the column to zero absolute width.
    ''' </summary>
    Public Property ShowEditButton As Boolean
        Get
            Return _ShowEditButton
        End Get
        Set(value As Boolean)
            Do While value <> _ShowEditButton
                EditFavorites.Visible = value
                _ShowEditButton = value
                If value Then
                    If value Then
                        With tlpMaster.ColumnStyles(0)
                            .Width = EditFavorites.Width
                            .SizeType = SizeType.AutoSize
                        End With
                    End If
                Else
                    With tlpMaster.ColumnStyles(0)
                        .Width = 0.0
                        .SizeType = SizeType.Absolute
                    End With
                End If
            Loop
        End Set
    End Property

#End Region

#Region "Protokollierung"

    ''' <summary>
    ''' Shadows hides the base member only for calls typed as DirView, and both paths set the same
    ''' base value.
    ''' </summary>
    Public Shadows Property UseWaitCursor As Boolean
        Get
            Return MyBase.UseWaitCursor
        End Get
        Set(value As Boolean)
            MyBase.UseWaitCursor = value
        End Set
    End Property


    ''' <summary>
    ''' Passing Nothing installs the no-op sink, so later calls to ProtokollAppendText still have a
    ''' target to invoke.
    ''' </summary>
    Public Shared Sub Register_ProtokollAppendText(ByVal Method As Action(Of String))
        If Method Is Nothing Then
            __ProtokollAppendText = AddressOf __EmptyProtokollAppendText
        Else
            __ProtokollAppendText = Method
        End If
    End Sub

    Public Shared Sub ProtokollAppendText(ByVal Text As String)
        ' Protokolliert Informationen in Form eines Strings.
        ' @Text: Zu protokollierender Text
        Try
            ' The sink is shared by all instances. A sink that throws is replaced for good by the
            ' no-op, so one failure silences logging for every later call.
            __ProtokollAppendText.Invoke(Text)
        Catch ex As Exception
            Try
                __ProtokollAppendText = AddressOf __EmptyProtokollAppendText
                __EmptyProtokollAppendText(Text)
            Catch
                ' Fehler in eigener Routine nicht abfangen.
            End Try
        End Try
    End Sub

    Private Shared Sub __EmptyProtokollAppendText(Text As String)
    End Sub

#End Region

    Public Sub RaiseChangeFolder()
        ' Nothing is raised before the control is shown or while _NoEvents is set.
        If _Shown Then
            If Not _NoEvents Then
                Dim Node As TreeNode = TreeView.SelectedNode
                ' Select Case True takes the first matching case, so a SpezialNode with a Tag
                ' never reaches the name-prefix test below.
                Select Case True
                    Case Node Is Nothing
                        ProtokollAppendText("")
                        RaiseEvent NoFolder("")
                    ' Such a node raises no event. When its Tag holds an exception, the node's
                    ' tooltip text is shown in an information box.
                    Case TypeOf Node Is SpezialNode AndAlso Node.Tag IsNot Nothing
                        Dim ex As Exception = TryCast(Node.Tag, Exception)
                        If ex IsNot Nothing Then
                            RenraRia.MessageBox.Message.Show(Me, Node.ToolTipText, "", RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                        End If
                    ' Network nodes, the computer and network roots, and special nodes whose name
                    ' starts with the given prefix are not folders, so NoFolder receives the node
                    ' name.
                    Case TypeOf Node Is NetNode, Node Is _NodeComputer, Node Is _NodeNetWork, TypeOf Node Is SpezialNode AndAlso Node.Name.StartsWith("^ŝ")
                        ProtokollAppendText("" & Node.Name)
                        RaiseEvent NoFolder(Node.Name)
                    Case Else
                        ProtokollAppendText("" & Node.Name)
                        ' A worker still running from an earlier selection is aborted first, so
                        ' only the newest selection leads to a ChangeFolder.
                        If _ThreadChangeFolder IsNot Nothing AndAlso _ThreadChangeFolder.IsAlive Then
                            _ThreadChangeFolder.Abort()
                        End If
                        _ThreadChangeFolder = New System.Threading.Thread(AddressOf ThreadRaiseChangeFolder)
                        _ThreadChangeFolder.CurrentCulture = My.Application.Culture
                        _ThreadChangeFolder.Priority = System.Threading.ThreadPriority.Highest
                        _ThreadChangeFolder.Start()
                End Select
            End If
        End If
    End Sub

    Public Sub ThreadRaiseChangeFolder()
        ' Invoke blocks the worker until the UI thread has raised ChangeFolder. When this is
        ' called on the UI thread itself, from SelectPath, the event runs synchronously.
        Me.Invoke(New InvokeChangeFolder(AddressOf InvokeRaiseChangeFolder))
    End Sub

    Public Sub StopChangeFolder()
        If _ThreadChangeFolder IsNot Nothing AndAlso _ThreadChangeFolder.IsAlive Then
            _ThreadChangeFolder.Abort()
        End If
    End Sub

    ''' <summary>
    ''' Exceptions from ChangeFolder handlers, including an abort of the worker, are swallowed so
    ''' they cannot escape onto the worker thread.
    ''' </summary>
    Public Sub InvokeRaiseChangeFolder()
        Try
            ProtokollAppendText("" & _Path)
            RaiseEvent ChangeFolder(_Path, TreeView.SelectedNode)
        Catch ex As System.Threading.ThreadAbortException
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Focus is passed on to the inner tree so keyboard input goes to the nodes.
    ''' </summary>
    Protected Overrides Sub OnGotFocus(e As EventArgs)
        TreeView.Focus()
        MyBase.OnGotFocus(e)
    End Sub

    Private Sub SelectTreeView()
        TreeView.Select()
    End Sub

    Public Sub AttachMouseWheelRedirector(ByVal Enabled As Boolean)
        If Enabled Then
            MouseAction.MouseWheelRedirector.Attach(TreeView)
        Else
            MouseAction.MouseWheelRedirector.Detach(TreeView)
        End If
    End Sub

    Public Sub StatusSet(ByVal Text As String, ByVal TextColor As Color)
        If _Status IsNot Nothing Then
            Me.Invoke(New StatusSetCallback(AddressOf InvokeStatusSet), New Object() {Text, TextColor})
        End If
    End Sub

    Public Sub StatusSet(ByVal Text As String)
        If _Status Is Nothing Then Return
        If Not String.IsNullOrEmpty(Text) Then
            ' Only the part after the first pipe is shown, so "E12|Disk full" displays as "Disk
            ' full".
            Dim Pos As Integer = Text.IndexOf("|"c)
            If Pos > -1 Then
                Text = Text.Substring(Pos + 1)
            End If
        End If
        Me.Invoke(New StatusSetCallback(AddressOf InvokeStatusSet), New Object() {Text, _StatusForeColor})
    End Sub

    Private Sub InvokeStatusSet(ByVal Text As String, ByVal TextColor As Color)
        _Status.ForeColor = TextColor
        _Status.Text = Text
        ' GetCurrentParent returns the strip now hosting the status item, and refreshing it paints
        ' the new text at once.
        _Status.GetCurrentParent().Refresh()
    End Sub

    Public Sub StatusColor(ByVal TextColor As Color)
        ' Any exception from Invoke, for example when the control has no handle yet, is swallowed.
        Try
            If _Status IsNot Nothing Then
                Me.Invoke(New StatusColorCallback(AddressOf InvokeStatusColor), New Object() {TextColor})
            End If
        Catch
        End Try
    End Sub

    Private Sub InvokeStatusColor(ByVal TextColor As Color)
        If _Status IsNot Nothing Then
            _Status.ForeColor = TextColor
        End If
    End Sub

    Public Function SelectPath(ByVal Path As String, Optional ByVal Refresh As Boolean = False) As Boolean
        Try
            ' With a handle, the selection runs on the UI thread. Without one, it runs directly,
            ' and Refresh is passed as False.
            If Me.IsHandleCreated Then
                If Me.IsDisposed Then
                    Return False
                Else
                    Return CBool(Me.Invoke(New SelectPathCallback(AddressOf SelectPathInternal), New Object() {Path, Refresh}))
                End If
            Else
                Return SelectPathInternal(Path, False)
            End If
        Finally
            ' The Finally block also runs when SelectPathInternal throws. With a handle, Refresh
            ' then raises ChangeFolder for the current path after the selection.
            If Refresh AndAlso Me.IsHandleCreated Then
                ThreadRaiseChangeFolder()
            End If
        End Try
    End Function

End Class
