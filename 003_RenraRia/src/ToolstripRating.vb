''' <summary>
''' Hosts a Rating control as a tool strip item, exposing its rating, percent rating and star color
''' and re-raising its DataChanged and ValueChanged events with this item as sender. Focus,
''' enter/leave and mouse enter/leave overrides set the _OwnFocus and _InMouse flags and then call
''' SetFocusColors, which repaints either the hosted control or this item's area of the parent
''' strip. Back color changes are copied onto the hosted control before that repaint.
''' </summary>
Public Class ToolstripRating
    Inherits ToolStripControlHost

    Private _OwnFocus As Boolean = False
    Private _InMouse As Boolean = False

    Sub New()
        MyBase.New(New Rating With {.Width = 100, .InnerPointsDivisor = 2.5, .BorderStyle = BorderStyle.Fixed3D, .DrawBorder = Global.Rating.BorderDraw.DrawToolStripBorder})
        ' Keeps a typed reference in a WithEvents field so the Handles clauses below attach to the
        ' hosted control's events.
        _RatingControl = CType(MyBase.Control, Rating)
        ' The host item gets the same width of 100 as the control, so the strip lays the item out
        ' at the control's size.
        MyBase.Width = 100

    End Sub

#Region "Properties"
    Public ReadOnly Property RatingControl As Rating
        Get
            Return _RatingControl
        End Get
    End Property

    Private WithEvents _RatingControl As Rating

    Shadows Event ValueChanged(ByVal sender As Object)
    Shadows Event DataChanged(ByVal sender As Object)

    Public Shadows Property Rating() As Integer
        Get
            Return _RatingControl.Rating
        End Get
        Set(ByVal value As Integer)
            _RatingControl.Rating = value
        End Set
    End Property

    Public Shadows Property RatingPercent() As Double
        Get
            Return _RatingControl.RatingPercent
        End Get
        Set(ByVal value As Double)
            _RatingControl.RatingPercent = value
        End Set
    End Property

    <System.ComponentModel.Category("Appearance"),
    System.ComponentModel.Description("Farbe der Bewertungssterne"),
    System.ComponentModel.DefaultValue("Gold")>
    Public Overloads Property StarColor() As Color
        Get
            Return _RatingControl.StarColor
        End Get
        Set(ByVal value As Color)
            _RatingControl.StarColor = value
        End Set
    End Property

#End Region

#Region "Eventhandler"

    Protected Overrides Sub OnBackColorChanged(ByVal e As System.EventArgs)
        _RatingControl.BackColor = MyBase.BackColor
        ' Setting the border color equal to the back color makes the drawn tool strip border match
        ' the new background.
        _RatingControl.ToolStripBorderColor = MyBase.BackColor

        SetFocusColors()

        MyBase.OnBackColorChanged(e)

    End Sub

    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        _OwnFocus = True
        SetFocusColors()
    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        _OwnFocus = False
        SetFocusColors()
    End Sub

    Private Delegate Sub SetVisibleCallback(ByVal Visible As Boolean)

    ''' <summary>
    ''' Control.Invoke needs a window handle, so the call is marshalled to the control's thread only
    ''' once the handle exists; before that, the visibility is set directly.
    ''' </summary>
    Sub ThreadSaveVisible(ByVal Visible As Boolean)

        If _RatingControl.IsHandleCreated Then
            Dim d As New SetVisibleCallback(AddressOf SetVisible)
            _RatingControl.Invoke(d, Visible)
        Else
            MyBase.Visible = Visible

        End If


    End Sub

    Private Sub SetVisible(ByVal Visible As Boolean)
        MyBase.Visible = Visible
    End Sub


    Private Sub SetFocusColors()
        ' When the item sits in the overflow drop-down, its parent is a ToolStripOverflow and only
        ' the hosted control is redrawn.
        Dim oToolstripOverflow As ToolStripOverflow = TryCast(MyBase.Parent, ToolStripOverflow)
        If oToolstripOverflow IsNot Nothing Then
            _RatingControl.Update()
        Else
            Dim parent As ToolStrip = MyBase.Parent
            ' An item not yet placed on a strip has nothing to repaint.
            If parent Is Nothing Then
                Return
            End If
            ' Invalidates only this item's bounds, found by its Name, and Update forces that area
            ' to repaint at once.
            parent.Invalidate(parent.Items(MyBase.Name).Bounds)
            parent.Update()
            parent = Nothing
        End If
    End Sub

    Protected Overrides Sub OnEnter(ByVal e As System.EventArgs)
        _OwnFocus = True
        SetFocusColors()
    End Sub

    Protected Overrides Sub OnLeave(ByVal e As System.EventArgs)
        _OwnFocus = False
        SetFocusColors()
    End Sub

    Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
        _InMouse = True
        SetFocusColors()
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        _InMouse = False
        SetFocusColors()
    End Sub

    ''' <summary>
    ''' The sender is replaced by Me so listeners receive the tool strip item rather than the inner
    ''' control.
    ''' </summary>
    Private Sub _MyControl_DataChanged(sender As Control) Handles _RatingControl.DataChanged
        RaiseEvent DataChanged(Me)
    End Sub

    Private Sub _MyControl_ValueChanged(sender As Control) Handles _RatingControl.ValueChanged
        RaiseEvent ValueChanged(Me)
    End Sub

#End Region

End Class
