''' <summary>
''' Adapts a WinForms TextBox to the EditControl interface by passing every property, method and
''' event straight through to the wrapped box. WPTextControl builds on it for a WPTextBox: it keeps
''' a second, more specific reference to the same box and overrides Text to read and write through
''' that reference. Events always come from the TextBox-typed field in the base class, so the
''' subclass forwards them with no extra code. The mouse-wheel flag follows ComboControl, except
''' that multiline boxes ignore it.
''' </summary>
Public Class TextControl
    Implements EditControl

    ''' <summary>
    ''' WithEvents lets the Handles clauses below subscribe automatically when a box is assigned.
    ''' </summary>
    Private WithEvents mv_TextBox As TextBox = Nothing

    Public Sub New()
    End Sub

    Public Sub New(TextBox As TextBox)
        ' Without this assignment the field stays Nothing, and every member of this class would
        ' then fail on a Nothing reference.
        mv_TextBox = TextBox

    End Sub

    Public Property Height() As Integer Implements EditControl.Height
        Get
            Return mv_TextBox.Height
        End Get
        Set(ByVal value As Integer)
            mv_TextBox.Height = value
        End Set
    End Property

    Public Property Location As Point Implements EditControl.Location
        Get
            Return mv_TextBox.Location
        End Get
        Set(value As Point)
            mv_TextBox.Location = value
        End Set
    End Property

    Public Property SelectionLength As Integer Implements EditControl.SelectionLength
        Get
            Return mv_TextBox.SelectionLength
        End Get
        Set(value As Integer)
            mv_TextBox.SelectionLength = value
        End Set
    End Property

    Public Property SelectionStart As Integer Implements EditControl.SelectionStart
        Get
            Return mv_TextBox.SelectionStart
        End Get
        Set(value As Integer)
            mv_TextBox.SelectionStart = value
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
            Return mv_TextBox.SelectedText
        End Get
        Set(ByVal Value As String)
            mv_TextBox.SelectedText = Value
        End Set
    End Property

    ''' <summary>
    ''' Overridable so that WPTextControl can route Text through its WPTextBox-typed reference while
    ''' the other members keep using this TextBox field.
    ''' </summary>
    Public Overridable Property Text() As String Implements EditControl.Text
        Get
            Return mv_TextBox.Text
        End Get
        Set(ByVal Value As String)
            mv_TextBox.Text = Value
        End Set
    End Property

    Public Property Width() As Integer Implements EditControl.Width
        Get
            Return mv_TextBox.Width
        End Get
        Set(ByVal value As Integer)
            mv_TextBox.Width = value
        End Set
    End Property


    Public Event KeyDown As EditControl.KeyDownEventHandler Implements EditControl.KeyDown

    ''' <summary>
    ''' Forwards with the inner TextBox as sender, so listeners see the box itself, not this
    ''' wrapper.
    ''' </summary>
    Private Sub mv_KeyDown(sender As Object, e As KeyEventArgs) Handles mv_TextBox.KeyDown

        RaiseEvent KeyDown(sender, e)

    End Sub


    Public Event KeyPress As EditControl.KeyPressEventHandler Implements EditControl.KeyPress

    Private Sub mv_KeyPress(sender As Object, e As KeyPressEventArgs) Handles mv_TextBox.KeyPress

        RaiseEvent KeyPress(sender, e)

    End Sub


    Public Event Leave As EditControl.LeaveEventHandler Implements EditControl.Leave

    Private Sub mv_Leave(sender As Object, e As EventArgs) Handles mv_TextBox.Leave

        RaiseEvent Leave(sender, e)

    End Sub


    Public Event PreviewKeyDown As EditControl.PreviewKeyDownEventHandler Implements EditControl.PreviewKeyDown

    Private Sub mv_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles mv_TextBox.PreviewKeyDown

        RaiseEvent PreviewKeyDown(sender, e)

    End Sub

    Public Event TextChanged As EditControl.TextChangedEventHandler Implements EditControl.TextChanged

    Private Sub mv_TextChanged(sender As Object, e As EventArgs) Handles mv_TextBox.TextChanged

        RaiseEvent TextChanged(sender, e)

    End Sub

    Public Sub [Select]() Implements EditControl.Select

        mv_TextBox.Select()

    End Sub

    Public Function PointToScreen(ByVal pt As Point) As Point Implements EditControl.PointToScreen

        Return mv_TextBox.PointToScreen(pt)

    End Function

    Public ReadOnly Property Name As String Implements EditControl.Name
        Get
            Return mv_TextBox.Name
        End Get
    End Property

    ''' <summary>
    ''' Records whether this box is registered with MouseWheelRedirector; the getter reports this
    ''' flag and does not ask the redirector.
    ''' </summary>
    Private _MouseWheelRedirectorAttach As Boolean = False

    Public Property MouseWheelRedirectorAttach As Boolean Implements EditControl.MouseWheelRedirectorAttach
        Get
            Return _MouseWheelRedirectorAttach
        End Get
        Set(value As Boolean)
            ' A multiline box ignores every assignment, so the flag keeps its value (False unless
            ' it was set before Multiline was turned on) and the redirector is never called.
            If mv_TextBox.Multiline Then
            ElseIf value <> _MouseWheelRedirectorAttach Then
                ' The flag is stored before Attach or Detach runs, so the getter shows the new
                ' state even if that call throws.
                _MouseWheelRedirectorAttach = value
                If value = False Then
                    RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Detach(mv_TextBox)
                ElseIf value = True Then
                    RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Attach(mv_TextBox)
                End If
            End If
        End Set
    End Property


End Class


''' <summary>
''' Wraps a WPTextBox; everything but Text is inherited from TextControl and goes through the base
''' TextBox field.
''' </summary>
Public Class WPTextControl
    Inherits TextControl

    ''' <summary>
    ''' Refers to the same object as the base class field; only its declared type differs.
    ''' </summary>
    Private WithEvents mv_WPTextBox As WPTextBox = Nothing

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(TextBox As WPTextBox)
        MyBase.New(TextBox)
        ' Both constructors must set their fields, because the base fields are private and only
        ' this field exposes the WPTextBox type.
        mv_WPTextBox = TextBox

    End Sub

    ''' <summary>
    ''' Because the call goes through a WPTextBox-typed reference, a Text member that WPTextBox
    ''' declares itself, even one that shadows TextBox.Text, is the one used.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Return mv_WPTextBox.Text
        End Get
        Set(ByVal Value As String)
            mv_WPTextBox.Text = Value
        End Set
    End Property

End Class
