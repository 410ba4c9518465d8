' A focusable custom control that keeps its text and height in an Edit object. On each resize it
' passes its client rectangle to that object and takes the height back from it. Painting, key and
' focus events go straight to the base class.
Imports System.Windows.Forms

Public Class TestTextbox
    Inherits Control

    Private oTextEdit As New Edit()

    Public Sub New()
        oTextEdit.Control = Me
        Height = oTextEdit.ClientRectangle.Height
        BackColor = Color.White
        ' ResizeRedraw repaints the whole surface on every resize. Double buffering with
        ' AllPaintingInWmPaint cuts flicker, and UpdateStyles applies these styles.
        SetStyle(ControlStyles.ResizeRedraw, True)
        SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)

        UpdateStyles()

    End Sub

    Protected ReadOnly Property CanFocus As Boolean
        Get
            Return True
        End Get
    End Property
    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        ' A click takes focus; the returned success flag is not used.
        Dim rvalue As Boolean = Focus()
        MyBase.OnMouseDown(e)
    End Sub
    ''' <summary>
    ''' Keys returning True reach OnKeyDown instead of being used for dialog navigation. Escape and
    ''' Enter, with or without Control, return False so the form still receives them.
    ''' </summary>
    Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
        Select Case keyData
            Case Keys.Right, Keys.Left
                Return True
            Case Keys.A To Keys.Z, Keys.D1 To Keys.D9, Keys.D0, Keys.NumPad0 To Keys.NumPad9
                Return True
            Case Keys.Shift Or Keys.Right, Keys.Shift Or Keys.Left, Keys.Shift Or Keys.Home, Keys.Shift Or Keys.End
                Return True
            Case Keys.Escape
                Return False
            Case Keys.Control Or Keys.Enter
                Return False
            Case Keys.Enter
                Return False
        End Select
        Return (MyBase.IsInputKey(keyData))
    End Function
    Protected Overrides Sub OnEnter(ByVal e As EventArgs)
        Dim rvalue As Boolean = Focus()
        MyBase.OnEnter(e)
    End Sub
    Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
        MyBase.OnGotFocus(e)
    End Sub
    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        MyBase.OnKeyPress(e)

    End Sub
    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        MyBase.OnKeyDown(e)
    End Sub
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)

    End Sub

    Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
        ' The rectangle goes to the Edit object first, so the height read back is the one it
        ' settles on, not the height the caller asked for.
        oTextEdit.ClientRectangle = Me.ClientRectangle
        Height = oTextEdit.ClientRectangle.Height
        MyBase.OnSizeChanged(e)
    End Sub

    Overrides Property Text As String
        Get
            ' Text is stored only in the Edit object.
            Return oTextEdit.Text
        End Get
        Set(value As String)
            oTextEdit.Text = value
        End Set
    End Property

End Class
