' A Windows Forms user control that shows a row of polygon stars as a rating, which the user sets
' by mouse click, arrow, Home or End keys, or a digit key. The current star count in _Stars is the
' single rating state; RatingPercent converts it to and from the percentage table _Percents, which
' StarsCount rebuilds. CalculateStars derives star size, the placement rectangle, the cached star
' path and the brushes from client size, padding and alignment, and CalculateBorder builds the
' region and border path; OnPaint only reads these cached values, so they are recalculated on
' resize, on padding changes and in the property setters before repainting. User changes go
' through InternDirty, which raises ValueChanged each time and DataChanged once until Dirty is
' cleared, while setting Rating or RatingPercent in code clears _Dirty without raising either
' event. The shared OpenPaint repeats layout and drawing without a control instance, for example
' inside a table cell.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports RenraRia.Dialog.Routinen.Drawing.Button

<System.Drawing.ToolboxBitmap("D:\Benutzer\Dokumente\Visual Studio 2010\Projects\Controls\Controls\star.png")> _
Partial Public Class Rating
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Read only by OnPaint. The hover and tool-strip variants change the look only when
    ''' BorderStyle is Fixed3D; with FixedSingle every value except DrawNoBorder draws the same dark
    ''' frame.
    ''' </summary>
    Public Enum BorderDraw As Integer
        DrawNoBorder = 0
        DrawHoverBorder = 1
        DrawToolStripBorder = 2
        DrawBorder = 3
    End Enum

    ''' <summary>
    ''' Both events pass the control itself. InternDirty raises DataChanged only on the first user
    ''' change after Dirty was False, and ValueChanged on every user change.
    ''' </summary>
    Public Event DataChanged(ByVal Thing As Control)
    Public Event ValueChanged(ByVal Thing As Control)


    ''' <summary>
    ''' Enthält die Anzahl Sterne die zu zeichnen sind.
    ''' </summary>
    Private _Stars As Integer = 0
    ''' <summary>
    ''' Ist der Pfad der als Stern gezeichnet wird.
    ''' </summary>
    Private _Stern As Drawing2D.GraphicsPath
    ''' <summary>
    ''' Ist die Anzahl der zu zeichnenden Sterne.
    ''' </summary>
    Private _StarsCount As Integer = 5
    ''' <summary>
    ''' Enthält die Anzahl der äußeren Zacken der Sterne.
    ''' </summary>
    Private _StarEdgesCount As Integer = 5
    ''' <summary>
    ''' Wird als Teiler zur Berechnung der inneren Punkte der Sterne verwendet.
    ''' </summary>
    Private _InnerPointsDivisor As Double = 2.5
    ''' <summary>
    ''' Enthält die Größe der zu zeichnenden Sterne.
    ''' </summary>
    Private _Size As Integer = 0
    ''' <summary>
    ''' Ist der Rahmen in dem die Sterne gezeichnet werden.
    ''' </summary>
    Private _StarsRectangle As Rectangle
    ''' <summary>
    ''' Ist der Pinsel der für die gesetzten Sterne verwendet wird.
    ''' </summary>
    Private _BrushSetted As Brush
    ''' <summary>
    ''' Ist der Pinsel der verwendet wird wenn eine Bewertung nicht mehr möglich ist.
    ''' </summary>
    Private _BrushSettedInvalid As Brush
    ''' <summary>
    ''' Ist der Pinsel der für das Hervorheben verwendet wird.
    ''' </summary>
    Private _BrushHighLight As Brush
    ''' <summary>
    ''' Wird für die Zuweisung der Ratings als Prozent verwendet.
    ''' </summary>
    Private _Percents() As Integer
    ''' <summary>
    ''' Ist der Pfad der als Rahmen gezeichnet wird.
    ''' </summary>
    Private _BorderPath As New System.Drawing.Drawing2D.GraphicsPath
    ''' <summary>
    ''' Gibt an dass das Control den Focus besitzt.
    ''' </summary>
    Private _Focused As Boolean = False
    ''' <summary>
    ''' Gibt an ob mit dem Control eine Bewertung abgegeben wurde.
    ''' </summary>
    Private _Dirty As Boolean = False
    'Zur Berechnung der Radiant Winkel für den Kreislauf
    Private Const Degrees90 As Double = Math.PI / 2
    ''' <summary>
    ''' Polar2Kartesisch compares angles against these exact values, so an angle that lands exactly
    ''' on an axis takes the exact axis case rather than the trigonometric one.
    ''' </summary>
    Private Const Degrees180 As Double = Math.PI
    Private Const Degrees270 As Double = Math.PI * 1.5
    Private Const Degrees360 As Double = Math.PI * 2

    ''' <summary>
    ''' Liest oder setzt die Farbe des Rahmens.
    ''' </summary>
    Public Property ToolStripBorderColor As Color = SystemColors.ControlDarkDark

    Private _BorderStyle As System.Windows.Forms.BorderStyle = Windows.Forms.BorderStyle.FixedSingle
    <DefaultValue(GetType(System.Windows.Forms.BorderStyle), "FixedSingle")>
    Public Property BorderStyle As System.Windows.Forms.BorderStyle
        Get
            Return _BorderStyle
        End Get
        Set(value As System.Windows.Forms.BorderStyle)
            _BorderStyle = value
            ' CalculateBorder rebuilds Region and _BorderPath from the current Bounds and then
            ' calls Refresh, so the new style is visible immediately.
            Call CalculateBorder()
        End Set
    End Property

    ''' <summary>
    ''' Liest oder setzt ob das Control eine Bewertung erhalten hat.
    ''' </summary>
    Public Property Dirty As Boolean
        Get
            Return _Dirty
        End Get
        Set(value As Boolean)
            ' Equal values return early, so repeating the current state neither raises events nor
            ' calls InternDirty.
            Dim IsSetValue As Boolean = _Dirty
            If IsSetValue = value Then Return
            ' Setting True goes through InternDirty, which raises ValueChanged and, because _Dirty
            ' is still False at that point, sets it and raises DataChanged. Setting False only
            ' clears the flag, so the next user change raises DataChanged again.
            If value Then
                Call InternDirty()
            End If
            _Dirty = value
        End Set
    End Property

    ''' <summary>
    ''' Liest oder setzt die Anordnung der Bewertungssterne.
    ''' </summary>
    <Description("Anordnung"), Category("Appearance"), DefaultValue("Center")> _
    Public Property Alignment As System.Windows.Forms.HorizontalAlignment
        Get
            Return _Alignment
        End Get
        Set(value As HorizontalAlignment)
            _Alignment = value
            ' Only the X position of _StarsRectangle depends on alignment, but the whole layout is
            ' recomputed and then repainted.
            Call Me.CalculateStars()
            Call Me.Refresh()
        End Set
    End Property
    Private _Alignment As System.Windows.Forms.HorizontalAlignment = Windows.Forms.HorizontalAlignment.Center

    ''' <summary>
    ''' Liest oder setzt die Farbe der Bewertungssterne.
    ''' </summary>
    <Description("Farbe der Bewertungssterne"), Category("Appearance"), DefaultValue("Gold")> _
    Public Property StarColor As Color
        Get
            ' Assigning to the property name sets the getter's return value.
            StarColor = Me._StarColor
        End Get
        Set(value As Color)
            Me._StarColor = value
            ' This rebuilds _BrushSetted with the new colour. No Refresh is called here, so the
            ' colour appears on the next repaint.
            Call Me.CalculateStars()
        End Set
    End Property
    Protected _StarColor As Color = Color.Gold

    ''' <summary>
    ''' Liest oder setzt die maximale  Anzahl der Bewertungssterne.
    ''' </summary>
    <Description("Anzahl Bewertungssterne")>
    <Category("Appearance")>
    <DefaultValue("5")>
    Public Property StarsCount As Integer
        Get
            Return _StarsCount
        End Get
        Set(value As Integer)
            ' Values below 1 are ignored. _Percents gets StarsCount + 1 entries, indexed by star
            ' count.
            If value < 1 Then Return
            _StarsCount = value
            ' Index 0 holds 0, index 1 holds 1 and the last index holds 99; the entries between
            ' are evenly spaced. For 5 stars this gives {0, 1, 25, 50, 75, 99}. For 1 star, the 99
            ' overwrites the 1, giving {0, 99}; for 2 stars it gives {0, 1, 99}.
            ReDim _Percents(_StarsCount)
            _Percents(0) = 0
            _Percents(1) = 1
            _Percents(_StarsCount) = 99
            Dim i As Integer
            ' This fills the middle entries with 100 * (i - 1) \ (n - 1) in integer division. For
            ' n = 5 and i = 3: 100 * 2 \ 4 = 50.
            For i = 2 To _Percents.GetUpperBound(0) - 1
                _Percents(i) = 100 * (i - 1) \ (_StarsCount - 1)
            Next
            Call CalculateStars()
            Call Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Liest oder setzt die Anzahl der äußeren Zacken der Bewertungssterne.
    ''' </summary>
    <Description("Anzahl Zacken der Bewertungssterne"), Category("Appearance"), DefaultValue("5")> _
    Public Property StarEdgesCount As Integer
        Get
            StarEdgesCount = Me._StarEdgesCount

        End Get
        Set(ByVal value As Integer)
            ' Fewer than 3 points cannot form a star outline, so such values are ignored.
            If value < 3 Then Return
            Me._StarEdgesCount = value
            Call Me.CalculateStars()
            Call Me.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Liest oder setzt den Teiler der zur Berechnung der inneren Punkte der Sterne verwendet wird.
    ''' </summary>
    <Description("Teiler für Kreis der inneren Punkte"), Category("Appearance"), DefaultValue("2")> _
    Public Property InnerPointsDivisor As Double
        Get
            Return _InnerPointsDivisor
        End Get
        Set(ByVal value As Double)
            ' Divisors below 1 are ignored. A divisor of 1 puts the inner points on the outer
            ' circle, so the outline becomes a polygon with twice as many corners.
            If value < 1 Then Return
            _InnerPointsDivisor = value
            Call CalculateStars()
            Call Refresh()
        End Set
    End Property


    ''' <summary>
    ''' Liest oder setzt die Bewertung als Prozentangabe.
    ''' </summary>
    <Description("Prozentangabe der Bewertung"), Category("Data"), DefaultValue("0")> _
    Public Property RatingPercent As Double
        Get
            ' This returns the table entry for the current star count; for example, 3 of 5 stars
            ' gives 50.
            Return _Percents(_Stars)
        End Get
        Set(value As Double)
            ' Values outside 0 to 100 are ignored. Setting a value in code clears _Dirty without
            ' raising events.
            If value < 0 Then Return
            If value > 100 Then Return
            _Dirty = False
            Dim ToAdd As Integer = 0
            ' The loop walks from the highest table entry downwards. ToAdd keeps the distance from
            ' the value up to the nearest higher entry seen so far, and the first entry at or
            ' below the value decides the result.
            For i As Integer = _Percents.GetUpperBound(0) To 0 Step -1
                If value = _Percents(i) Then
                    _Stars = i
                    Exit For
                ElseIf value < _Percents(i) Then
                    ' CInt rounds the Double to the nearest integer, so 60.4 is treated as 60 in
                    ' these distances.
                    ToAdd = _Percents(i) - CInt(value)
                ElseIf value > _Percents(i) Then
                    ' Rest is the distance down to this lower entry. When the higher neighbour is
                    ' strictly closer, the next star count is taken; ties go to the lower count.
                    ' With 5 stars, 60 gives Rest 10 against ToAdd 15, so 3 stars; 65 gives Rest
                    ' 15 against ToAdd 10, so 4 stars.
                    Dim Rest As Integer = CInt(value) - _Percents(i)
                    If Rest > ToAdd Then
                        _Stars = i + 1
                        ' This is reached only when the value lies above the top entry of 99. For
                        ' example, 100 gives Rest 1 > ToAdd 0, so i + 1 = 6, which is clamped to
                        ' 5.
                        If _Stars > _StarsCount Then
                            _Stars = _StarsCount
                        End If
                    Else
                        _Stars = i
                    End If
                    Exit For
                End If
            Next
            ' Invalidate followed by Update repaints synchronously rather than waiting for the
            ' message queue.
            Me.Invalidate(ClientRectangle)
            Me.Update()
        End Set
    End Property

    ''' <summary>
    ''' Liest die aktuelle Bewertung in Anzahl Sternen.
    ''' </summary>
    <Description("Bewertung als Anzahl Sterne"), Category("Data"), DefaultValue("0")> _
    Public Property Rating As Integer
        Get
            Return _Stars
        End Get
        Set(value As Integer)
            ' Counts outside 0 to StarsCount are ignored. Like RatingPercent, this clears _Dirty
            ' without raising ValueChanged or DataChanged.
            If value < 0 OrElse value > _StarsCount Then Return
            _Dirty = False
            _Stars = value
            Me.Invalidate(ClientRectangle)
            Me.Update()
        End Set
    End Property
    ''' <summary>
    ''' Its signature matches the SetVisibleCallback delegate.
    ''' </summary>
    Private Sub SetVisible(ByVal value As Boolean)
        Visible = value
    End Sub
    ''' <summary>
    ''' Liest oder setzt ob das Control den Button-Style Vista-Style verwendet.
    ''' </summary>
    <DefaultValue("False"),
     Description("Hintergrund als Vistaverlauf darstellen (Button)"),
     Category("Appearance")>
    Public Property ButtonBackground As Boolean
        Get
            ' When True, OnPaint fills the background with DrawBarOS instead of a solid brush. It
            ' also changes how the idle and hover Fixed3D borders are drawn.
            Return _ButtonBackGround
        End Get
        Set(value As Boolean)
            _ButtonBackGround = value
            Call Me.Refresh()
        End Set
    End Property
    Private _ButtonBackGround As Boolean = True
    <DefaultValue(GetType(BorderDraw), "DrawBorder"), Category("Appearance")>
    Public Property DrawBorder As BorderDraw
        Get
            Return _DrawBorder
        End Get
        Set(value As BorderDraw)
            ' Equal values return early to avoid a needless repaint.
            Dim IsSetValue As BorderDraw = _DrawBorder
            If IsSetValue = value Then Return
            _DrawBorder = value
            Me.Refresh()
        End Set
    End Property
    Private _DrawBorder As BorderDraw = BorderDraw.DrawBorder

    ''' <summary>
    ''' Speichert die von OnMousseMove verwendete Bewertung.
    ''' </summary>
    Private _MouseRating As Double = -1

    ''' <summary>
    ''' ForeColor is the outline pen of filled stars and is set before InitializeComponent.
    ''' </summary>
    Public Sub New()
        ForeColor = Color.DarkGoldenrod
        Call Me.InitializeComponent()
        ' CalculateStars returns early while the client width is below 2, so the path and brushes
        ' may only be created on the first resize.
        Call CalculateStars()
        BackColor = Color.White
        ' This goes through the property setter, so CalculateBorder builds the region and border
        ' path from the current Bounds.
        BorderStyle = Windows.Forms.BorderStyle.FixedSingle
        ' The literal table equals what the StarsCount setter computes for the default of 5 stars;
        ' the setter itself is not called here.
        _Percents = New Integer() {0, 1, 25, 50, 75, 99}
        ' AllPaintingInWmPaint and OptimizedDoubleBuffer let OnPaint draw everything into one
        ' buffer. Selectable lets the control take focus so the key handlers receive input, and
        ' ResizeRedraw repaints after every resize.
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        SetStyle(ControlStyles.Selectable, True)
        SetStyle(ControlStyles.ResizeRedraw, True)
        SetStyle(ControlStyles.StandardClick, True)
        UpdateStyles()
    End Sub

#Region "Standardverhalten überschreiben"

    ''' <summary>
    ''' Legt die minimale Größe fest.
    ''' </summary>
    Public Overrides Property MinimumSize As Size
        Get
            ' When no minimum is set, 30 x 10 is reported. The fallback is only returned and is
            ' never stored in the base property.
            MinimumSize = MyBase.MinimumSize
            If MinimumSize.IsEmpty Then
                MinimumSize = New Size(30, 10)
            End If
        End Get
        Set(value As Size)
            MyBase.MinimumSize = value
        End Set
    End Property

    ''' <summary>
    ''' Zeichnet einen Stern auf einen GraphicsPath.
    ''' </summary>
    ''' <param name="Size">Gewünschte Größe des Sterns.</param>
    ''' <returns>Stern als GraphicsPath.</returns>
    Public Function Star(ByVal Size As Integer) As System.Drawing.Drawing2D.GraphicsPath
        ' The polygon has two points per edge: even indices are outer tips on radius Size / 2, and
        ' odd indices are inner corners on that radius divided by _InnerPointsDivisor.
        Dim TempStar As New Drawing2D.GraphicsPath
        Dim p(StarEdgesCount * 2 - 1) As Point
        Dim MOffset As Single = Size / 2
        Dim IOffset As Single = MOffset / _InnerPointsDivisor
        ' Every point is shifted by half the size, so the star fits in a Size x Size box at the
        ' origin. OnPaint moves that box by translating the Graphics.
        Dim MCenter As New SizeF(MOffset, MOffset)
        Dim Winkelschritt As Double = Degrees360 / _StarEdgesCount
        ' Starting at 90 degrees puts the first tip straight up, because Polar2Kartesisch returns
        ' negative Y for 90 degrees. With 5 edges the tips are 72 degrees apart.
        Dim Winkel As Double = Degrees90
        For i = 0 To p.GetUpperBound(0) Step 2
            p(i) = Point.Truncate(Polar2Kartesisch(MOffset, Winkel) + MCenter)
            Winkel += Winkelschritt
            ' Wrapping keeps every angle within 0 to 2 pi, the only range in which
            ' Polar2Kartesisch assigns quadrant signs.
            If Winkel > Degrees360 Then
                Winkel = Winkel - Degrees360
            End If
        Next
        ' The inner corners start half a step past the first tip, so they fall between two tips.
        ' With Size 20, 5 edges and divisor 2.5, the inner radius is 10 / 2.5 = 4 at 126, 198, 270
        ' degrees and so on.
        Winkel = Degrees90 + Winkelschritt / 2 'Verschoben für zweiten Schleifendurchlauf
        For j = 1 To p.GetUpperBound(0) Step 2
            ' Point.Truncate drops fractions toward zero, so corners can shift by up to one pixel.
            p(j) = Point.Truncate(Polar2Kartesisch(IOffset, Winkel) + MCenter)
            Winkel += Winkelschritt
            If Winkel > Degrees360 Then
                Winkel = Winkel - Degrees360
            End If
        Next
        TempStar.AddPolygon(p)
        Return TempStar
    End Function
    ''' <summary>
    ''' This shared variant takes the point count and divisor as parameters instead of reading
    ''' instance fields, and OpenPaint uses it; its geometry is the same as the instance Star.
    ''' </summary>
    Public Shared Function Star(ByVal Size As Integer, ByVal Count As Integer, ByVal InnerPointDivisor As Double) As System.Drawing.Drawing2D.GraphicsPath
        Dim TempStar As New Drawing2D.GraphicsPath
        Dim p(Count * 2 - 1) As Point
        Dim MOffset As Single = Size / 2
        Dim IOffset As Single = MOffset / InnerPointDivisor
        Dim MCenter As New SizeF(MOffset, MOffset)
        Dim Winkelschritt As Double = Degrees360 / Count
        Dim Winkel As Double = Degrees90
        For i = 0 To p.GetUpperBound(0) Step 2
            p(i) = Point.Truncate(Polar2Kartesisch(MOffset, Winkel) + MCenter)
            Winkel += Winkelschritt
            If Winkel > Degrees360 Then
                Winkel = Winkel - Degrees360
            End If
        Next
        Winkel = Degrees90 + Winkelschritt / 2 'Verschoben für zweiten Schleifendurchlauf
        For j = 1 To p.GetUpperBound(0) Step 2
            p(j) = Point.Truncate(Polar2Kartesisch(IOffset, Winkel) + MCenter)
            Winkel += Winkelschritt
            If Winkel > Degrees360 Then
                Winkel = Winkel - Degrees360
            End If
        Next
        TempStar.AddPolygon(p)
        Return TempStar
    End Function

    ''' <summary>
    ''' This converts a radius and an angle in radians into screen coordinates with Y pointing down,
    ''' which amounts to (L cos a, -L sin a).
    ''' </summary>
    Public Shared Function Polar2Kartesisch(ByVal Length As Double, ByVal Winkel As Double) As PointF
        Polar2Kartesisch = New PointF
        Select Case Winkel
            ' Exact axis angles give exact values, without floating-point residue from Cos or Sin.
            Case 0, Degrees360
                Polar2Kartesisch.X = Length
                Polar2Kartesisch.Y = 0
            Case Degrees90
                Polar2Kartesisch.X = 0
                Polar2Kartesisch.Y = -Length
            Case Degrees180
                Polar2Kartesisch.X = -Length
                Polar2Kartesisch.Y = 0
            Case Degrees270
                Polar2Kartesisch.X = 0
                Polar2Kartesisch.Y = Length
            ' Other angles start from the absolute values of cos and sin and then get their signs
            ' by quadrant. For 126 degrees, cos is about -0.588 and sin about 0.809, so quadrant 2
            ' gives X = -0.588 L and Y = -0.809 L, up and to the left.
            Case Else
                'Positiv
                Polar2Kartesisch.X = Math.Abs(CSng(Length * Math.Cos(Winkel)))
                Polar2Kartesisch.Y = Math.Abs(CSng(Length * Math.Sin(Winkel)))

                ' Boundary angles never reach this inner Select, because the outer one handles
                ' them. Angles outside 0 to 2 pi match no range and keep both components positive.
                Select Case Winkel
                    Case 0 To Degrees90 '1. Quadrant Negative Y Achse
                        Polar2Kartesisch.Y = -Polar2Kartesisch.Y
                    Case Degrees90 To Degrees180 '2. Quadrant Negative X Achse
                        Dim t As Single = Polar2Kartesisch.X
                        Polar2Kartesisch.X = -t
                        Polar2Kartesisch.Y = -Polar2Kartesisch.Y
                    Case Degrees180 To Degrees270 '3. Quadrant Positive Y Achse
                        Polar2Kartesisch.X = -Polar2Kartesisch.X
                    Case Degrees270 To Degrees360 '4. Quadrant Positive Y und X Achse
                End Select
        End Select
    End Function

    ''' <summary>
    ''' Berechnet die einzelnen Punkte für die Anzeige der Bewertung als Stern.
    ''' </summary>
    Private Sub CalculateStars()
        ' A client width below 2 returns before anything is disposed, so the previous path and
        ' brushes stay in use.
        If Me.ClientSize.Width < 2 Then Return
        If _Stern IsNot Nothing Then
            _Stern.Dispose()
        End If
        ' The star size comes from the height: one pixel above and below plus the vertical padding
        ' are left free.
        Me._Size = Me.ClientSize.Height - 2 - Me.Padding.Vertical
        ' The row needs (size + 1) per star, one pixel of gap each, plus the horizontal padding
        ' and one more pixel. If that exceeds the width, the size is derived from the width
        ' instead. For example, with a 100 x 24 client, no padding and 5 stars: size 22 needs 116
        ' pixels, so size becomes 99 \ 5 - 1 = 18 and the row is 96 wide.
        Dim SW As Integer = (_Size + 1) * _StarsCount + Me.Padding.Horizontal + 1

        If SW > Me.ClientSize.Width Then
            _Size = (Me.ClientSize.Width - 1 - Me.Padding.Horizontal) \ _StarsCount - 1
        End If
        ' The rectangle width includes the horizontal padding, and OnMouseMove and OnMouseDown
        ' divide the mouse offset by this width.
        _StarsRectangle.Width = ((_Size + 1) * _StarsCount) + Me.Padding.Horizontal + 1
        _StarsRectangle.Height = _Size
        Select Case _Alignment
            Case Windows.Forms.HorizontalAlignment.Left
                _StarsRectangle.X = Me.ClientRectangle.X + Me.Padding.Left
            Case Windows.Forms.HorizontalAlignment.Right
                _StarsRectangle.X = Me.ClientRectangle.X + Me.ClientRectangle.Width - _StarsRectangle.Width - Me.Padding.Right
            Case Windows.Forms.HorizontalAlignment.Center
                ' The shift by one halves the free width and rounds toward negative infinity, so a
                ' row wider than the client is centred with its overflow split on both sides.
                _StarsRectangle.X = Me.ClientRectangle.X + ((Me.ClientRectangle.Width - _StarsRectangle.Width) >> 1)
        End Select

        _StarsRectangle.Y = Me.ClientRectangle.Y + ((Me.ClientRectangle.Height - _StarsRectangle.Height) >> 1)
        ' The star path and the three brushes are sized to one star and are disposed before being
        ' replaced. The brushes are used for set stars, for set stars during hover (light gray)
        ' and for hovered stars (yellow).
        _Stern = Star(_Size)
        If _BrushSetted IsNot Nothing Then
            _BrushSetted.Dispose()
        End If
        _BrushSetted = RenraRia.Dialog.Routinen.Graphics.GetGlassBarBrush(New Size(_Size, _Size), _StarColor, RotateFlipType.RotateNoneFlipNone)
        If _BrushSettedInvalid IsNot Nothing Then _BrushSettedInvalid.Dispose()
        _BrushSettedInvalid = RenraRia.Dialog.Routinen.Graphics.GetGlassBarBrush(New Size(_Size, _Size), Color.LightGray, RotateFlipType.RotateNoneFlipNone)
        If _BrushHighLight IsNot Nothing Then _BrushHighLight.Dispose()
        _BrushHighLight = RenraRia.Dialog.Routinen.Graphics.GetGlassBarBrush(New Size(_Size, _Size), Color.Yellow, RotateFlipType.RotateNoneFlipNone)

    End Sub

    ''' <summary>
    ''' This is the same layout arithmetic as the instance CalculateStars, but it writes into the
    ''' ByRef Destination and Size for OpenPaint, with no width guard and nothing to dispose.
    ''' </summary>
    Private Shared Sub CalculateStars(ByVal Client As Rectangle, ByVal Count As Integer, ByRef Destination As Rectangle, ByRef Size As Integer, ByVal Padding As Padding, ByVal Alignement As HorizontalAlignment)
        Size = Client.Height - 2 - Padding.Vertical
        Dim SW As Integer = (Size + 1) * Count + Padding.Horizontal + 1

        If SW > Client.Width Then
            Size = (Client.Width - 1 - Padding.Horizontal) \ Count - 1
        End If
        Destination.Width = (Size + 1) * Count + Padding.Horizontal + 1
        Destination.Height = Size
        Select Case Alignement
            Case Windows.Forms.HorizontalAlignment.Left
                Destination.X = Client.X + Padding.Left
            Case Windows.Forms.HorizontalAlignment.Center
                Destination.X = Client.X + ((Client.Width - Destination.Width) >> 1)
            Case Windows.Forms.HorizontalAlignment.Right
                Destination.X = Client.X + Client.Width - Destination.Width - Padding.Right
        End Select
        Destination.Y = Client.Y + ((Client.Height - Destination.Height) >> 1)
    End Sub
    ''' <summary>
    ''' Berechnet den Rahmen des Controls
    ''' </summary>
    Protected Sub CalculateBorder()
        ' The region clips where the control can paint, and _BorderPath is what OnPaint strokes
        ' for the frame.
        Dim t1 As Rectangle
        Select Case _BorderStyle
            Case Windows.Forms.BorderStyle.FixedSingle
                ' Any exception from disposing the previous path is caught and ignored, so the
                ' rebuild continues.
                Try
                    _BorderPath.Dispose()
                Catch
                End Try
                Me.Region = New Region(New System.Drawing.Rectangle(Point.Empty, Me.Bounds.Size))
                'Rahmen
                t1 = New Rectangle(Point.Empty, Me.Bounds.Size)
                ' A rectangle outline covers one pixel more than its width and height, so
                ' shrinking by one keeps the right and bottom lines inside the control.
                t1.Width -= 1
                t1.Height -= 1
                _BorderPath = New System.Drawing.Drawing2D.GraphicsPath
                _BorderPath.AddRectangle(t1)

            Case Windows.Forms.BorderStyle.Fixed3D
                Try
                    _BorderPath.Dispose()
                Catch
                End Try
                ' From bounds W x H at the origin, Inflate and the two increments give (-1, -1, W
                ' + 3, H + 3).
                t1 = Me.Bounds
                t1.Location = Point.Empty
                t1.Inflate(1, 1)
                t1.Height += 1
                t1.Width += 1
                Select Case RenraRia.Skin.Skin.SkinStyle
                    Case RenraRia.Skin.Skin.SkinStyleMember.Windows8
                        Me.Region = New Region(t1)
                        ' Shrinking back by one and then by two more gives (0, 0, W - 1, H - 1),
                        ' the same frame rectangle as FixedSingle.
                        t1.Inflate(-1, -1)
                        t1.Height -= 2
                        t1.Width -= 2
                        _BorderPath = New System.Drawing.Drawing2D.GraphicsPath
                        _BorderPath.AddRectangle(t1)
                    Case Else
                        Me.Region = New Region(ButtonProperties.CalculateOldStandardPaths(t1))
                        'Rahmen
                        t1.Height -= 1
                        t1.Width -= 1
                        _BorderPath = ButtonProperties.CalculateOldStandardPaths(t1)
                End Select
            ' With None, _BorderPath is left as it was; OnPaint never strokes it for this style.
            Case Windows.Forms.BorderStyle.None
                Me.Region = New Region(New System.Drawing.Rectangle(Point.Empty, Me.Bounds.Size))
        End Select
        Call Refresh()
    End Sub
    ''' <summary>
    ''' This is the shared counterpart used by OpenPaint, and the caller owns and disposes the
    ''' returned path. FixedSingle places the rectangle at the origin, while Fixed3D keeps the given
    ''' rectangle's location and grows it by one pixel on each side.
    ''' </summary>
    Protected Shared Function GetBorderPath(ByVal BorderStyle As System.Windows.Forms.BorderStyle, ByVal Size As Rectangle) As System.Drawing.Drawing2D.GraphicsPath
        Dim t1 As Rectangle
        Select Case BorderStyle
            Case Windows.Forms.BorderStyle.FixedSingle
                t1 = New Rectangle(Point.Empty, Size.Size)
                t1.Width -= 1
                t1.Height -= 1
                GetBorderPath = New System.Drawing.Drawing2D.GraphicsPath
                GetBorderPath.AddRectangle(t1)
            Case Windows.Forms.BorderStyle.Fixed3D
                t1 = Size
                t1.Inflate(1, 1)

                Select Case RenraRia.Skin.Skin.SkinStyle
                    Case RenraRia.Skin.Skin.SkinStyleMember.Windows8
                        GetBorderPath = New System.Drawing.Drawing2D.GraphicsPath
                        GetBorderPath.AddRectangle(t1)
                    Case Else
                        GetBorderPath = ButtonProperties.CalculateOldStandardPaths(t1)
                End Select
            Case Else
                GetBorderPath = New System.Drawing.Drawing2D.GraphicsPath
        End Select
    End Function

    ''' <summary>
    ''' Zeichnet eine Bewertung ohne eigenes Control, z. B. in eine Tabellenzelle. Ein Double-Wert gilt als Prozentangabe
    ''' (wie RatingPercent), jeder andere Zahlwert als Anzahl Sterne.
    ''' </summary>
    Public Shared Sub OpenPaint(ByVal g As System.Drawing.Graphics, ByVal value As Object, ByVal enabled As Boolean, ByVal count As Integer, ByVal edges As Integer,
                                ByVal starColor As Color, ByVal foreColor As Color, ByVal backColor As Color, ByVal buttonBackground As Boolean,
                                ByVal client As Rectangle, ByVal innerPointsDivisor As Double, ByVal borderStyle As System.Windows.Forms.BorderStyle,
                                ByVal padding As Padding, ByVal alignment As HorizontalAlignment, ByVal paintBackground As Boolean)
        ' A count below 1 draws nothing, not even the background.
        If count < 1 Then Return
        Dim stars As Integer = 0
        ' Only a Double is read as a percentage. A Single, Integer or numeric string is treated as
        ' a star count.
        If TypeOf value Is Double Then
            ' Prozentstufen wie bei StarsCount: 0, 1, dann gleichmäßig bis 99
            For i As Integer = count To 0 Step -1
                ' The levels are 0, 1, then 100 * (i - 1) \ (count - 1), with 99 at count; for 5
                ' stars these are 0, 1, 25, 50, 75, 99. The highest level not above the value
                ' wins, so this rounds down: 60 gives 3 stars, 0.5 gives 0 and 100 gives 5.
                Dim p As Integer = If(i = 0, 0, If(i = 1, 1, If(i = count, 99, 100 * (i - 1) \ (count - 1))))
                ' A negative value passes no level, so stars stays 0.
                If CDbl(value) >= p Then stars = i : Exit For
            Next
        ElseIf value IsNot Nothing AndAlso IsNumeric(value) Then
            ' The star count is clamped to 0..count; CInt rounds fractional numbers and numeric
            ' strings.
            stars = Math.Max(0, Math.Min(count, CInt(value)))
        End If
        If paintBackground AndAlso backColor <> Color.Transparent Then
            If buttonBackground Then
                RenraRia.Dialog.Routinen.Graphics.DrawBarOS(client, backColor, g)
            Else
                Using Brush = New SolidBrush(backColor)
                    g.FillRectangle(Brush, client)
                End Using
            End If
        End If
        Dim r As Rectangle
        Dim size As Integer
        ' Layout comes from the shared CalculateStars. When the resulting size is below 1, the
        ' method returns after the background, without stars or border.
        CalculateStars(client, count, r, size, padding, alignment)
        If size < 1 Then Return
        Using Stern = Star(size, edges, innerPointsDivisor),
              Brush = RenraRia.Dialog.Routinen.Graphics.GetGlassBarBrush(New Size(size, size), If(enabled, starColor, Color.LightGray), RotateFlipType.RotateNoneFlipNone),
              BPen = New Pen(foreColor)
            ' The caller's SmoothingMode is restored afterwards, and the container undoes the
            ' per-star translations.
            Dim mode As System.Drawing.Drawing2D.SmoothingMode = g.SmoothingMode
            g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality
            Dim Container As GraphicsContainer = g.BeginContainer
            g.TranslateTransform(r.X, r.Y)
            For i As Integer = 1 To count
                If i <= stars Then
                    g.FillPath(Brush, Stern)
                    g.DrawPath(BPen, Stern)
                Else
                    g.DrawPath(System.Drawing.SystemPens.GrayText, Stern)
                End If
                g.TranslateTransform(size + 1, 0)
            Next
            g.EndContainer(Container)
            g.SmoothingMode = mode
        End Using
        ' Every style except None gets the same ControlDarkDark frame; no hover or tool-strip
        ' variants exist here.
        If borderStyle <> System.Windows.Forms.BorderStyle.None Then
            Using Path = GetBorderPath(borderStyle, client)
                g.DrawPath(SystemPens.ControlDarkDark, Path)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Overridable hook called after every user change to _Stars and from the Dirty setter.
    ''' ValueChanged fires on every call, DataChanged only on the first call after _Dirty was False.
    ''' </summary>
    Protected Overridable Sub InternDirty()
        RaiseEvent ValueChanged(Me)
        If Not _Dirty Then
            _Dirty = True
            RaiseEvent DataChanged(Me)
        End If
    End Sub

    Protected Overrides Sub OnForeColorChanged(ByVal e As System.EventArgs)
        ' ForeColor is the outline pen of filled stars, so a change needs a repaint.
        Call Refresh()
        Call MyBase.OnForeColorChanged(e)
    End Sub

    ''' <summary>
    ''' Zeichnet das Bewertungscontrol.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Try/Finally makes sure ResumeLayout runs even if drawing throws.
        Me.SuspendLayout()
        Try
            ' A Transparent BackColor skips background filling so the parent shows through.
            If Me.BackColor <> Color.Transparent Then
                If ButtonBackground Then
                    Call RenraRia.Dialog.Routinen.Graphics.DrawBarOS(ClientRectangle, BackColor, e.Graphics)
                Else
                    Using Brush = New SolidBrush(BackColor)
                        e.Graphics.FillRectangle(Brush, ClientRectangle)
                    End Using
                End If
            End If
            With e.Graphics
                .SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality
                Dim Container As GraphicsContainer = .BeginContainer
                ' Each star is drawn at the origin of the translated space, and the translation
                ' then moves size + 1 pixels right per star.
                .TranslateTransform(_StarsRectangle.X, _StarsRectangle.Y)
                ' A _MouseRating above -1 means the pointer is over the star row, so a hover
                ' preview replaces the normal rendering.
                If _MouseRating > -1 Then
                    ' The hovered count is the floor of the mouse fraction times the number of
                    ' stars, plus one. At 45% over 5 stars, floor(2.25) + 1 = 3.
                    ' Rectangle.Contains excludes the right edge, so the fraction stays below 1
                    ' and the count never exceeds StarsCount; only the exact left edge gives 0.
                    Dim HL As Integer = CInt(Int(_MouseRating / 100 * _StarsCount)) + 1
                    If _MouseRating = 0 Then HL = 0
                    For i As Integer = 1 To _StarsCount
                        If i <= HL Then
                            .FillPath(_BrushHighLight, _Stern)
                            Using BPen = New Pen(Me.ForeColor)
                                .DrawPath(BPen, _Stern)
                            End Using
                        ElseIf i <= _Stars Then
                            .FillPath(_BrushSettedInvalid, _Stern)
                            Using BPen = New Pen(Me.ForeColor)
                                .DrawPath(BPen, _Stern)
                            End Using
                        Else
                            .DrawPath(System.Drawing.SystemPens.GrayText, _Stern)
                        End If
                        .TranslateTransform(_Size + 1, 0)
                    Next
                Else
                    For i As Integer = 1 To _StarsCount
                        If i <= _Stars Then
                            .FillPath(_BrushSetted, _Stern)
                            Using BPen = New Pen(Me.ForeColor)
                                .DrawPath(BPen, _Stern)
                            End Using
                        Else
                            .DrawPath(System.Drawing.SystemPens.GrayText, _Stern)
                        End If
                        .TranslateTransform(_Size + 1, 0)
                    Next
                End If

                ' Ending the container removes the star translation, so the border path is drawn
                ' in control coordinates.
                Call .EndContainer(Container)
                Dim T As Rectangle = Bounds
                T.Location = Point.Empty
                'Rahmen
                Select Case True
                    Case _DrawBorder = BorderDraw.DrawNoBorder, _BorderStyle = Windows.Forms.BorderStyle.None
                    Case Not Enabled
                        .DrawPath(RenraRia.Dialog.Routinen.Graphics.FramePenDisabled, _BorderPath)
                    Case _DrawBorder = BorderDraw.DrawBorder AndAlso _BorderStyle = Windows.Forms.BorderStyle.Fixed3D
                        .DrawPath(SystemPens.ControlDarkDark, _BorderPath)
                    Case _DrawBorder = BorderDraw.DrawHoverBorder AndAlso _BorderStyle = Windows.Forms.BorderStyle.Fixed3D
                        Select Case True
                            Case _Focused
                                .DrawPath(RenraRia.Dialog.Routinen.Graphics.FramePenHoverDark, _BorderPath)
                            ' The hover test covers the whole control, not just the star row.
                            ' MousePosition is in screen coordinates, hence PointToClient.
                            Case T.Contains(PointToClient(MousePosition))
                                .DrawPath(RenraRia.Dialog.Routinen.Graphics.FramePenHover, _BorderPath)
                                If Not _ButtonBackGround Then
                                    .DrawLine(RenraRia.Dialog.Routinen.Graphics.FramePenHoverDark, 1, 0, Right - 2, 0)
                                End If
                            Case Else
                                If _ButtonBackGround Then
                                    .DrawPath(RenraRia.Dialog.Routinen.Graphics.FramePen, _BorderPath)
                                Else
                                    .DrawPath(SystemPens.ControlLight, _BorderPath)
                                    .DrawLine(RenraRia.Dialog.Routinen.Graphics.FramePen, 1, 0, Right - 2, 0)
                                End If
                        End Select
                    Case _DrawBorder = BorderDraw.DrawToolStripBorder AndAlso _BorderStyle = Windows.Forms.BorderStyle.Fixed3D
                        Select Case True
                            Case T.Contains(PointToClient(MousePosition))
                                .DrawPath(RenraRia.Dialog.Routinen.Graphics.FramePenToolstripHover, _BorderPath)
                            Case _Focused
                                .DrawPath(RenraRia.Dialog.Routinen.Graphics.FramePenToolstripHover, _BorderPath)
                            Case Else
                                Using RBPen = New Pen(ToolStripBorderColor)
                                    .DrawPath(RBPen, _BorderPath)
                                End Using
                                ' When idle, the tool-strip frame is stroked in
                                ' ToolStripBorderColor and then darkened by a translucent black
                                ' overlay.
                                Using DrawBorderBPen As New Pen(Color.FromArgb(64, Color.Black))
                                    Using RBPen = New Pen(ToolStripBorderColor)
                                        .DrawPath(RBPen, _BorderPath)
                                        .DrawPath(DrawBorderBPen, _BorderPath)
                                    End Using
                                End Using
                        End Select
                    ' FixedSingle draws the same dark frame for any DrawBorder value other than
                    ' DrawNoBorder.
                    Case _BorderStyle = Windows.Forms.BorderStyle.FixedSingle
                        .DrawPath(SystemPens.ControlDarkDark, _BorderPath)
                End Select
            End With
        Finally
            Call Me.ResumeLayout()
        End Try
        Call MyBase.OnPaint(e)
    End Sub

    ''' <summary>
    ''' Berechnet die einzelnen Punkte für die Anzeige der Bewertung als Stern.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        ' The layout and border are recalculated before the base raises Resize, so handlers and
        ' the ResizeRedraw repaint see the new geometry.
        Call Me.CalculateStars()
        Call CalculateBorder()
        Call MyBase.OnResize(e)
    End Sub

    ''' <summary>
    ''' Berechnet die einzelnen Punkte für die Anzeige der Bewertung als Stern.
    ''' </summary>
    Protected Overrides Sub OnPaddingChanged(ByVal e As EventArgs)
        ' Padding changes the star size and position, so the cache is rebuilt before repainting.
        Call Me.CalculateStars()
        Call Me.Refresh()
        Call MyBase.OnPaddingChanged(e)
    End Sub

    ''' <summary>
    ''' Ermittelt die Anzahl der aktiven Sternchen bei frei existierendem Mauszeiger.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' The hover value is the mouse offset as a percentage of the row width. With the row at X
        ' 2 and 96 wide, mouse X 50 gives 50; outside the row, -1 turns the preview off.
        If _StarsRectangle.Contains(e.Location) Then
            _MouseRating = ((e.Location.X - _StarsRectangle.X) / _StarsRectangle.Width) * 100
        Else
            _MouseRating = -1
        End If
        Me.SuspendLayout()
        Me.Invalidate(ClientRectangle)
        Me.Update()
        Me.ResumeLayout()
        Call MyBase.OnMouseMove(e)
    End Sub

    ''' <summary>
    ''' Ermittelt die Anzahl der aktiven Sternchen und legt sie als Bewertung fest.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' The previous count is kept so that InternDirty runs only when the click actually changes
        ' the rating.
        Dim SetStars As Integer = _Stars
        If _StarsRectangle.Contains(e.Location) Then
            _MouseRating = ((e.Location.X - _StarsRectangle.X) / _StarsRectangle.Width) * 100
            ' The exact left edge clears the rating; otherwise the count uses the same formula as
            ' the hover preview, so 50% over 5 stars sets 3.
            Select Case True
                Case _MouseRating = 0
                    _Stars = 0
                    If SetStars > 0 Then
                        Call InternDirty()
                    End If
                Case Else
                    _Stars = CInt(Int(_MouseRating / 100 * _StarsCount)) + 1
                    If _Stars <> SetStars Then
                        Call InternDirty()
                    End If
            End Select
        Else
            ' A click inside the control but outside the star row clears the rating.
            _Stars = 0
            If SetStars > 0 Then
                Call InternDirty()
            End If
        End If
        Me.SuspendLayout()
        ' Only the star row is invalidated, since the border does not depend on the rating.
        Me.Invalidate(_StarsRectangle)
        Me.Update()
        Me.ResumeLayout()
        Call MyBase.OnMouseDown(e)
    End Sub

    ''' <summary>
    ''' Zeichnet alle Sternchen als inaktiv.
    ''' </summary>
    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        ' Resetting the hover value makes the next paint show the stored rating again.
        _MouseRating = -1
        Call MyBase.OnMouseLeave(e)
        Me.SuspendLayout()
        Me.Invalidate(ClientRectangle)
        Me.Update()
        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Zeichnet das Control als aktiv.
    ''' </summary>
    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        ' _Focused selects the focused variants of the Fixed3D hover and tool-strip borders in
        ' OnPaint.
        _Focused = True
        Me.SuspendLayout()
        Me.Invalidate(ClientRectangle)
        Me.Update()
        Me.ResumeLayout()
        Call MyBase.OnGotFocus(e)
    End Sub

    ''' <summary>
    ''' Zeichnet das Control als  inaktiv.
    ''' </summary>
    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        _Focused = False
        Me.SuspendLayout()
        Me.Invalidate(ClientRectangle)
        Me.Update()
        Me.ResumeLayout()
        Call MyBase.OnLostFocus(e)
    End Sub

    ''' <summary>
    ''' Verhindert die Änderung der Farbe durch die Desienereinstellungen bei Wert = Color.Transparent.
    ''' </summary>
    Protected Overrides Sub OnBackColorChanged(ByVal e As System.EventArgs)
        ' A fully opaque colour sets the Opaque style, so the system skips background erasing. Any
        ' alpha below 255 turns it off and enables SupportsTransparentBackColor.
        Select Case BackColor.A
            Case 255
                SetStyle(ControlStyles.Opaque, True)
            Case Else
                SetStyle(ControlStyles.Opaque, False)
                SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        End Select
        Me.UpdateStyles()
        Call MyBase.OnBackColorChanged(e)
    End Sub

    Protected Overrides Function IsInputKey(ByVal KeyData As System.Windows.Forms.Keys) As Boolean
        ' Reporting these keys as input keys keeps arrows, Home and End from moving focus, so
        ' OnKeyDown receives them. KeyData includes modifiers, so Shift+Left, for example, is not
        ' matched.
        Select Case KeyData
            Case Keys.D0 To Keys.D9, Keys.NumPad0 To Keys.NumPad9, Keys.Home, Keys.End,
                Keys.Left, Keys.Right
                Return True
            Case Else
                Return MyBase.IsInputKey(KeyData)
        End Select
    End Function

    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Each key changes _Stars only when it is not already at the limit, so InternDirty runs
        ' only on a real change.
        Select Case e.KeyData
            Case Keys.Home 'Alle abschalten
                If _Stars <= 0 Then Exit Select
                _Stars = 0
                Me.Invalidate(_StarsRectangle)
                Me.Update()
                Call InternDirty()
            Case Keys.End 'Alle anschalten
                If _Stars >= _StarsCount Then Exit Select
                _Stars = _StarsCount
                Me.Invalidate(_StarsRectangle)
                Me.Update()
                Call InternDirty()
            Case Keys.Left 'Links
                If _Stars <= 0 Then Exit Select
                _Stars = _Stars - 1
                Me.Invalidate(_StarsRectangle)
                Me.Update()
                Call InternDirty()
            Case Keys.Right 'Rechts
                If _Stars >= _StarsCount Then Exit Select
                _Stars = _Stars + 1
                Me.Invalidate(_StarsRectangle)
                Me.Update()
                Call InternDirty()
        End Select
        Call MyBase.OnKeyDown(e)
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Select Case e.KeyChar
            Case "0"c To "9"c
                ' Digits 0 to 9 are contiguous from code 48, so subtracting 48 gives the digit's
                ' value. A digit above StarsCount is ignored; with 5 stars, for example, 7 does
                ' nothing. This handler does not compare with the current count, so pressing the
                ' current digit still calls InternDirty.
                Dim NewValue As Integer = Asc(e.KeyChar) - 48
                If NewValue < 0 Then Exit Select
                If NewValue > _StarsCount Then Exit Select
                _Stars = NewValue
                Me.Invalidate(_StarsRectangle)
                Me.Update()
                Call InternDirty()
        End Select
        Call MyBase.OnKeyPress(e)
    End Sub

#End Region

    Private Delegate Sub InvokeCallback()
    Private Delegate Sub SetVisibleCallback(ByVal Visible As Boolean)

End Class
