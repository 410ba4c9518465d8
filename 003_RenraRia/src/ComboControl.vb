''' <summary>
''' Adapts a WinForms ComboBox to the EditControl interface so callers can treat it like any other
''' edit field. Each interface property reads or writes the same-named property of the wrapped box,
''' and each forwarded event is re-raised unchanged from that box's own handler. The wrapper holds
''' no copy of text, size or selection: the ComboBox stays the single source of these values. The
''' only state of its own is the mouse-wheel flag, which turns registration with
''' MouseWheelRedirector on and off.
''' </summary>
Public Class ComboControl
    Implements EditControl

    ''' <summary>
    ''' WithEvents makes every Handles mv_ComboBox handler below attach automatically as soon as a
    ''' box is assigned here.
    ''' </summary>
    Private WithEvents mv_ComboBox As ComboBox = Nothing

    ''' <summary>
    ''' Leaves the wrapped box Nothing, so any later property or method call hits a Nothing
    ''' reference until a box is supplied.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(CmBx As ComboBox)
        ' Assigning the WithEvents field here is what hooks up the forwarding handlers for this
        ' box's events.
        mv_ComboBox = CmBx

    End Sub

    ''' <summary>
    ''' DropDownHeight, DropDownWidth and DroppedDown are not in EditControl, so only code holding a
    ''' ComboControl reference can reach them.
    ''' </summary>
    Public Property DropDownHeight() As Integer
        Get
            Return mv_ComboBox.DropDownHeight
        End Get

        Set(ByVal value As Integer)
            mv_ComboBox.DropDownHeight = value
        End Set
    End Property

    Public Property DropDownWidth() As Integer
        Get
            Return mv_ComboBox.DropDownWidth
        End Get

        Set(ByVal Value As Integer)
            mv_ComboBox.DropDownWidth = Value
        End Set
    End Property

    Public Property DroppedDown() As Boolean
        Get
            Return mv_ComboBox.DroppedDown
        End Get

        Set(ByVal Value As Boolean)
            mv_ComboBox.DroppedDown = Value
        End Set
    End Property

    Public Property Height() As Integer Implements EditControl.Height
        Get
            Return mv_ComboBox.Height
        End Get
        Set(ByVal value As Integer)
            mv_ComboBox.Height = value
        End Set
    End Property

    Public Property Location As Point Implements EditControl.Location
        Get
            Return mv_ComboBox.Location
        End Get
        Set(value As Point)
            mv_ComboBox.Location = value
        End Set
    End Property

    ''' <summary>
    ''' Selection start and length are passed straight through, so range checks are whatever the
    ''' ComboBox itself enforces.
    ''' </summary>
    Public Property SelectionLength As Integer Implements EditControl.SelectionLength
        Get
            Return mv_ComboBox.SelectionLength
        End Get
        Set(value As Integer)
            mv_ComboBox.SelectionLength = value
        End Set
    End Property

    Public Property SelectionStart As Integer Implements EditControl.SelectionStart
        Get
            Return mv_ComboBox.SelectionStart
        End Get
        Set(value As Integer)
            mv_ComboBox.SelectionStart = value
        End Set
    End Property

    ''' <summary>
    '''     Gets or sets a string that represents the currently selected text in the control.
    ''' </summary>
    ''' <value>
    '''     A string that represents the currently selected text in the control.
    ''' </value>
    Public Property SelectedText() As String Implements EditControl.SelectedText
        Get
            Return mv_ComboBox.SelectedText
        End Get
        Set(ByVal Value As String)
            mv_ComboBox.SelectedText = Value
        End Set
    End Property

    Public Property Text() As String Implements EditControl.Text
        Get
            Return mv_ComboBox.Text
        End Get
        Set(ByVal Value As String)
            mv_ComboBox.Text = Value
        End Set
    End Property


    Public Property Width() As Integer Implements EditControl.Width
        Get
            Return mv_ComboBox.Width
        End Get
        Set(ByVal value As Integer)
            mv_ComboBox.Width = value
        End Set
    End Property


    ''' <summary>
    ''' Subscribers receive the inner ComboBox as sender, not this wrapper, so handlers must not
    ''' cast sender to ComboControl.
    ''' </summary>
    Public Event KeyDown As EditControl.KeyDownEventHandler Implements EditControl.KeyDown


    Private Sub mv_KeyDown(sender As Object, e As KeyEventArgs) Handles mv_ComboBox.KeyDown

        RaiseEvent KeyDown(sender, e)

    End Sub


    Public Event KeyPress As EditControl.KeyPressEventHandler Implements EditControl.KeyPress

    Private Sub mv_KeyPress(sender As Object, e As KeyPressEventArgs) Handles mv_ComboBox.KeyPress

        RaiseEvent KeyPress(sender, e)

    End Sub


    Public Event Leave As EditControl.LeaveEventHandler Implements EditControl.Leave


    Private Sub mv_Leave(sender As Object, e As EventArgs) Handles mv_ComboBox.Leave

        RaiseEvent Leave(sender, e)

    End Sub

    Public Event PreviewKeyDown As EditControl.PreviewKeyDownEventHandler Implements EditControl.PreviewKeyDown


    Private Sub mv_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles mv_ComboBox.PreviewKeyDown

        RaiseEvent PreviewKeyDown(sender, e)

    End Sub

    Public Event TextChanged As EditControl.TextChangedEventHandler Implements EditControl.TextChanged


    Private Sub mv_TextChanged(sender As Object, e As EventArgs) Handles mv_ComboBox.TextChanged

        RaiseEvent TextChanged(sender, e)

    End Sub


    Public Sub [Select]() Implements EditControl.Select

        ' Select is bracketed because Select is a Visual Basic keyword.
        mv_ComboBox.Select()

    End Sub

    Public Function PointToScreen(ByVal pt As Point) As Point Implements EditControl.PointToScreen

        ' Converts a point from the combo box's client coordinates, not the parent form's, to
        ' screen coordinates.
        Return mv_ComboBox.PointToScreen(pt)

    End Function

    Public ReadOnly Property Name As String Implements EditControl.Name
        Get
            Return mv_ComboBox.Name
        End Get
    End Property

    ''' <summary>
    ''' Starts False to match a box that has not been registered with the redirector.
    ''' </summary>
    Private _MouseWheelRedirectorAttach As Boolean = False

    Public Property MouseWheelRedirectorAttach As Boolean Implements EditControl.MouseWheelRedirectorAttach
        Get
            Return _MouseWheelRedirectorAttach
        End Get
        Set(value As Boolean)
            ' Attach or Detach runs only on an actual change, so setting the same value twice
            ' neither registers the box twice nor detaches a box that was never attached.
            If value <> _MouseWheelRedirectorAttach Then
                _MouseWheelRedirectorAttach = value
                ' A first assignment of False does nothing, because the guard above already
                ' filters it out.
                If value = False Then
                    RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Detach(mv_ComboBox)
                ElseIf value = True Then
                    RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Attach(mv_ComboBox)
                End If
            End If
        End Set
    End Property


End Class
