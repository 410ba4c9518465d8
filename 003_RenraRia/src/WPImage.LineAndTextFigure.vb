' Supplies three figure types that a WPImage control draws: a pen-framed rectangle, a straight
' line and a text box. Each derives from FigureItem and keeps its geometry in _Origin and
' _Dimensions. Public positions are translated to and from that stored origin through
' CalcOriginToViewPosition and CalcViewPositionToOrigin. The WPImage passed to the drawing methods
' maps image coordinates to screen coordinates with PointToView, RectangleToView or
' ScaledToViewRectangle. Cloning builds an empty instance, lets BaseClone copy the shared
' FigureItem state, and then copies only the fields the subclass adds.
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.TextBox
Imports System.Drawing.Text
Imports System.Drawing.Imaging

Partial Public Class WPImage
    Inherits UserControl

    Partial Public Class RectangleFigure
        Inherits FigureItem

        ''' <summary>
        ''' Picks the cursor for the figure's on-screen rectangle. Inside a band of half the mouse
        ''' sensitivity around the edges, it offers a resize cursor for the corner or edge under the
        ''' mouse. Anywhere else in that inflated area it offers SizeAll, and outside it the base
        ''' class decides.
        ''' </summary>
        Public Overrides Function WorkMouseCursor(mouseLocation As Point, viewarea As Rectangle, e As MouseEventArgs) As Cursor
            ' Integer division, so a sensitivity of 9 gives a band of 4 pixels and a sensitivity
            ' of 1 gives 0. Because the tests below use a strict "<", a band of 0 matches no edge,
            ' and the whole rectangle returns SizeAll.
            Dim sense As Integer = MouseSensitivity \ 2
            Dim hitArea As Rectangle = Rectangle.Inflate(viewarea, sense, sense)
            If hitArea.Contains(mouseLocation) Then
                ' Select Case True takes the first case whose condition holds, so corners are
                ' tested before plain edges. If that case's inner If fails, no later case is tried
                ' and control falls through to SizeAll. Example with sense 4: a point at (Left+2,
                ' Y-3) lands in the top-left corner case, even though it also lies within the
                ' left-edge band.
                Select Case True
                    Case Math.Abs(mouseLocation.X - viewarea.Left) < sense AndAlso Math.Abs(mouseLocation.Y - viewarea.Y) < sense
                        ' Compared with ContentAlignment members, "> TopRight" excludes the
                        ' top-row alignments and "< BottomLeft" excludes the bottom-row ones. Each
                        ' corner or edge therefore offers resizing only when _OriginPosition
                        ' passes both the row test and the column mask for that side.
                        If _OriginPosition > ContentAlignment.TopRight AndAlso (_OriginPosition And 273) = 0 Then Return Cursors.SizeNWSE
                    Case Math.Abs(mouseLocation.X - viewarea.Right) < sense AndAlso Math.Abs(mouseLocation.Y - viewarea.Bottom) < sense
                        If _OriginPosition < ContentAlignment.BottomLeft AndAlso (_OriginPosition And 1092) = 0 Then Return Cursors.SizeNWSE
                    Case Math.Abs(mouseLocation.X - viewarea.X) < sense AndAlso Math.Abs(mouseLocation.Y - viewarea.Bottom) < sense
                        If _OriginPosition < ContentAlignment.BottomLeft AndAlso (_OriginPosition And 273) = 0 Then Return Cursors.SizeNESW
                    Case Math.Abs(mouseLocation.X - viewarea.Right) < sense AndAlso Math.Abs(mouseLocation.Y - viewarea.Y) < sense
                        If _OriginPosition > ContentAlignment.TopRight AndAlso (_OriginPosition And 1092) = 0 Then Return Cursors.SizeNESW
                    ' Plain edges: left and right are tested against masks of _OriginPosition, and
                    ' top and bottom are tested against the row comparisons.
                    Case Math.Abs(mouseLocation.X - viewarea.X) < sense
                        If (_OriginPosition And 273) = 0 Then Return Cursors.SizeWE
                    Case Math.Abs(mouseLocation.X - viewarea.Right) < sense
                        If (_OriginPosition And 1092) = 0 Then Return Cursors.SizeWE
                    Case Math.Abs(mouseLocation.Y - viewarea.Y) < sense
                        If _OriginPosition > ContentAlignment.TopRight Then Return Cursors.SizeNS
                    Case Math.Abs(mouseLocation.Y - viewarea.Bottom) < sense
                        If _OriginPosition < ContentAlignment.BottomLeft Then Return Cursors.SizeNS
                End Select
                ' Reached for the interior, and also for any corner or edge whose resize was
                ' refused by _OriginPosition.
                Return Cursors.SizeAll
            End If
            Return MyBase.WorkMouseCursor(mouseLocation, viewarea, e)
        End Function

        Public Enum RectangleFrameType
            Flat = 0 'One layer of Pen Width on outside
            Window = 1 'One layer of Width in the center of rectangle
            Symmetric = 2 'One layer of width outside and layer of width inside 
        End Enum

        ''' <summary>
        ''' The client area lies inside the pen stroke. It is inset by half the pen width on each
        ''' side and shrunk by the full pen width. Example: origin (10,20), size 100x50, pen 4 gives
        ''' a corner of (12,22) and a size of 96x46, which are then converted to a view position.
        ''' The setter reverses these steps and subtracts the half width again.
        ''' </summary>
        Public Overrides Property ClientOrigin As PointF
            Get
                Dim PW As Single = _Pen.Width
                Dim PenWidth2 As Single = PW / 2
                Dim loc As PointF
                loc = New PointF(_Origin.X + PenWidth2, _Origin.Y + PenWidth2)
                Return CalcOriginToViewPosition(loc, New SizeF(_Dimensions.Width - PW, _Dimensions.Height - PW))
            End Get
            Set(val As PointF)
                Dim PW As Single = _Pen.Width
                Dim PenWidth2 As Single = PW / 2
                val = CalcViewPositionToOrigin(val, New SizeF(_Dimensions.Width - PW, _Dimensions.Height - PW))
                _Origin.X = val.X - PenWidth2
                _Origin.Y = val.Y - PenWidth2
            End Set
        End Property

        ''' <summary>
        ''' Same inner rectangle as ClientOrigin, but returned as stored and not converted to a view
        ''' position. The setter passes the value to the base unchanged.
        ''' </summary>
        Public Overrides Property ClientRectangle As RectangleF
            Get
                Dim PW As Single = _Pen.Width
                Dim PenWidth2 As Single = PW / 2
                Dim CliRec As RectangleF = New RectangleF(_Origin.X + PenWidth2, _Origin.Y + PenWidth2, _Dimensions.Width - PW, _Dimensions.Height - PW)
                Return CliRec
            End Get
            Set(value As RectangleF)
                MyBase.ClientRectangle = value
            End Set
        End Property

        ''' <summary>
        ''' Outer extent including the half of the pen stroke that lies outside the outline.
        ''' Example: origin (10,20), size 100x50, pen 4 gives (8,18,104,54).
        ''' </summary>
        Public Overrides Property Bounds As RectangleF
            Get
                Dim PW As Single
                ' With no pen, PW stays 0 and Bounds equals the stored origin and size.
                If _Pen IsNot Nothing Then PW = _Pen.Width
                Dim PenWidth2 As Single = PW / 2
                Dim CliRec As RectangleF = New RectangleF(_Origin.X - PenWidth2, _Origin.Y - PenWidth2, _Dimensions.Width + PW, _Dimensions.Height + PW)
                Return CliRec
            End Get
            Set(value As RectangleF)
                MyBase.Bounds = value
            End Set
        End Property

        'Copies figure item and returns it
        Public Overrides Function Clone() As FigureItem
            ' Copies the rectangle's own fields after BaseClone has filled in the shared
            ' FigureItem state.
            Dim fi As RectangleFigure = New RectangleFigure
            BaseClone(fi)
            fi._RelativePenWidth = _RelativePenWidth
            fi._FillColor = _FillColor
            fi._FrameType = _FrameType

            Return fi
        End Function

        ''' <summary>
        ''' Left empty, so clearing memory changes nothing for a rectangle.
        ''' </summary>
        Public Overrides Sub ClearMemory()
        End Sub


        'Returns region for drawing
        Public Overrides Function DrawingRegion(WPImg As WPImage, gr As Graphics) As Region
            ' Rounds the origin and takes the ceiling of the size, so fractional edges are
            ' covered. Example: origin (1.4,2.6) and size (10.2,5.0) give (1,3) and 11x5. The pen
            ' stroke outside the outline is not added here.
            Dim rec As Rectangle = New Rectangle(Point.Round(_Origin), Size.Ceiling(_Dimensions))
            Return New Region(WPImg.RectangleToView(rec))
        End Function
    End Class

    <Serializable()>
    Public Class LineFigure
        Inherits FigureItem

        ''' <summary>
        ''' Clone works too!
        ''' </summary>
        Private Sub New()

        End Sub
        ''' <summary>
        ''' The given point is turned into the stored origin by CalcViewPositionToOrigin. The pen is
        ''' assigned through the Pen property and not the field.
        ''' </summary>
        Public Sub New(LBpos As Point, Size As Size, pn As Pen, n As String, Optional [ReadOnly] As Boolean = False)
            Me.ReadOnly = [ReadOnly]
            _Name = n
            _Dimensions = Size
            _Origin = CalcViewPositionToOrigin(LBpos)
            Pen = pn
        End Sub


        Public Overrides Sub DrawFigure(WPImg As WPImage, gr As Graphics)
            ' The end point is the origin plus the dimensions. The start is rounded and the end
            ' rounded up. Example: origin (0.4,0.4) and size (10.2,5.3) draw from (0,0) to (11,6)
            ' before PointToView.
            Dim loc As PointF = New PointF(_Origin.X + _Dimensions.Width, _Origin.Y + _Dimensions.Height)
            gr.DrawLine(_Pen.Pen, WPImg.PointToView(Point.Round(_Origin)), WPImg.PointToView(Point.Ceiling(loc)))
        End Sub


        Public Overrides Sub DrawSelectedFigure(WPImg As WPImage, gr As Graphics, col As Brush, FrameWidth As Integer)
            ' A temporary pen built from the selection brush and frame width. The Finally block
            ' disposes it even if DrawLine throws.
            Dim pn As New Pen(col, FrameWidth)
            Try
                Dim loc As PointF = New PointF(_Origin.X + _Dimensions.Width, _Origin.Y + _Dimensions.Height)
                gr.DrawLine(pn, WPImg.PointToView(Point.Round(_Origin)), WPImg.PointToView(Point.Ceiling(loc)))
            Finally
                If pn IsNot Nothing Then pn.Dispose()
            End Try
        End Sub

        Public Overrides Function ContainsPoint(p As Point) As Boolean
            ' The hit test uses the whole rectangle spanned by the origin and dimensions, not only
            ' the stroke of the line.
            With New RectangleF(_Origin, _Dimensions)
                Return .Contains(p)
            End With
        End Function

        ''' <summary>
        ''' Only 90, 180 and 270 degrees change the line, and any other angle leaves it untouched.
        ''' The centre is found, rotated with RotatePointRel inside the given size, and then turned
        ''' back into a stored origin.
        ''' </summary>
        Public Overrides Sub Rotate(size As SizeF, degrees As Integer)
            Select Case degrees
                Case 90
                    ' The MiddleCenter position is used so the rotation turns the line about its
                    ' centre.
                    Dim loc As PointF = CalcOriginToViewPosition(_Origin, ContentAlignment.MiddleCenter)
                    loc = RotatePointRel(size, degrees, loc)
                    ' For quarter turns, width and height are swapped before the origin is
                    ' recomputed from the rotated centre. A half turn keeps the size.
                    Dim d As Single = _Dimensions.Width
                    _Dimensions.Width = _Dimensions.Height
                    _Dimensions.Height = d
                    _Origin = CalcViewPositionToOrigin(loc)
                Case 180
                    Dim loc As PointF = CalcOriginToViewPosition(_Origin, ContentAlignment.MiddleCenter)
                    loc = RotatePointRel(size, degrees, loc)
                    _Origin = CalcViewPositionToOrigin(loc)
                Case 270
                    Dim loc As PointF = CalcOriginToViewPosition(_Origin, ContentAlignment.MiddleCenter)
                    loc = RotatePointRel(size, degrees, loc)
                    Dim d As Single = _Dimensions.Width
                    _Dimensions.Width = _Dimensions.Height
                    _Dimensions.Height = d
                    _Origin = CalcViewPositionToOrigin(loc)
                Case Else

            End Select
        End Sub

        ''Copies figure item and returns it
        Public Overrides Function Clone() As FigureItem
            ' A line has no fields of its own, so BaseClone is the whole copy.
            Dim fl As LineFigure = New LineFigure
            BaseClone(fl)
            Return fl
        End Function

        Public Overrides Sub ClearMemory()

        End Sub

        ''' <summary>
        ''' The region is the figure's rectangle as scaled by ScaledToViewRectangle for this image.
        ''' </summary>
        Public Overrides Function DrawingRegion(WPImg As WPImage, gr As Graphics) As Region
            Return New Region(ScaledToViewRectangle(WPImg))
        End Function
    End Class


    ''' <summary>
    ''' A figure which can display text in a rectangle
    ''' </summary>
    <Serializable()>
    Partial Public Class TextFigure
        Inherits FigureItem
        Implements FigureTextClient
        Protected _Text As String
        Private _Alignment As ContentAlignment
        Protected _Degrees As Integer = 0
        Private _FontFamilyName As String = "Arial"
        Protected _FontStyle As FontStyle = FontStyle.Regular
        Protected _FontSize As Single = 10
        Private _TextServer As FigureTextServer = Nothing
        Protected _TextColor As Color = Color.FromArgb(_Transparency, Color.Black)
        Private _RelativeTextSize As Boolean = False
        ''' <summary>
        ''' Cached text measurement, not serialized. The Text and FontSize setters clear it to
        ''' Size.Empty.
        ''' </summary>
        <NonSerialized()> Protected _MeasureStringSize As Size
        Protected _Angle As Single = 0
        Protected _Transparency As Integer = 255

#Region "Text properties"
        Public Property Alignment As ContentAlignment
            Get
                Return _Alignment
            End Get
            Set(val As ContentAlignment)
                _Alignment = val
            End Set
        End Property

        ''' <summary>
        ''' Intern name of used font family
        ''' </summary>
        Public Property FontFamilyName As String
            Get
                Return _FontFamilyName
            End Get
            Set(value As String)
                _FontFamilyName = value
            End Set
        End Property

        ''' <summary>
        ''' Bold text property
        ''' </summary>
        Public Property Bold As Boolean
            Get
                ' Bold, Italic and Underline each set or clear one flag in _FontStyle and leave
                ' the other flags as they are.
                Return (_FontStyle And FontStyle.Bold) <> 0
            End Get
            Set(ByVal [set] As Boolean)
                If [set] Then
                    _FontStyle = _FontStyle Or FontStyle.Bold
                Else
                    _FontStyle = _FontStyle And Not FontStyle.Bold
                End If
            End Set
        End Property

        ''' <summary>
        ''' Italic text property
        ''' </summary>
        Public Property Italic As Boolean
            Get
                Return (_FontStyle And FontStyle.Italic) <> 0
            End Get
            Set(ByVal [set] As Boolean)
                If [set] Then
                    _FontStyle = _FontStyle Or FontStyle.Italic
                Else
                    _FontStyle = _FontStyle And Not FontStyle.Italic
                End If
            End Set
        End Property

        ''' <summary>
        ''' Underline text property
        ''' </summary>
        Public Property Underline As Boolean
            Get
                Return (_FontStyle And FontStyle.Underline) <> 0
            End Get
            Set(ByVal [set] As Boolean)
                If [set] Then
                    _FontStyle = _FontStyle Or FontStyle.Underline
                Else
                    _FontStyle = _FontStyle And Not FontStyle.Underline
                End If
            End Set
        End Property

        ''' <summary>
        ''' Fonts Size
        ''' </summary>
        Public Property FontSize As Single
            Get
                Return _FontSize
            End Get
            Set(value As Single)
                _FontSize = value
                ' Clears the cached measurement, because a new size changes how large the text
                ' measures.
                _MeasureStringSize = Size.Empty
            End Set
        End Property


        ''' <summary>
        ''' Source of text for this object
        ''' </summary>
        Public Property TextServer As FigureTextServer Implements FigureTextClient.TextServer
            Get
                Return _TextServer
            End Get
            Set(Value As FigureTextServer)
                _TextServer = Value
            End Set
        End Property

        Public Property RelativeTextSize As Boolean
            Get
                Return _RelativeTextSize
            End Get
            Set(value As Boolean)
                _RelativeTextSize = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Parameterless constructor for derived classes. It leaves every field at its initializer
        ''' value.
        ''' </summary>
        Protected Sub New()
        End Sub

        ''' <summary>
        ''' Creates a new text figure with all parameters.
        ''' </summary>
        ''' <param name="Text">Text to show</param>
        ''' <param name="LBpos">Location of left bottom corner</param>
        ''' <param name="Size">Width and height of rectable around text</param>
        ''' <param name="Alignment">Alignment in rectangle</param>
        ''' <param name="color">Color of text</param>
        ''' <param name="Name">Intern name of font</param>
        ''' <param name="EmSize">Em size</param>
        ''' <param name="n">Name of figure</param>
        Public Sub New(Text As String, LBpos As Point, Size As Size, Alignment As ContentAlignment, color As Color, Name As String, EmSize As Single, n As String)
            ' Unlike the line constructor, this one neither sets ReadOnly nor assigns a pen. The
            ' color is stored with its own alpha and does not pass through the TextColor setter.
            _Name = n
            _Text = Text
            _Dimensions = Size
            _Origin = CalcViewPositionToOrigin(LBpos)
            _Alignment = Alignment
            _TextColor = color
            _FontFamilyName = Name
            _FontSize = EmSize
        End Sub

        Public Overridable Property Text As String
            Get
                Return _Text
            End Get
            Set(ByVal Value As String)
                _Text = Value
                ' Clears the cached measurement, because new text measures differently.
                _MeasureStringSize = Size.Empty
            End Set
        End Property


        ''' <summary>
        ''' True font color.
        ''' </summary>
        ''' <remarks>Only setting this parameter sets the transparency value too.</remarks>
        Public Property TextColor As Color
            Get
                Return _TextColor
            End Get
            Set(ByVal Value As Color)
                ' The alpha of the incoming color is discarded and replaced by _Transparency.
                ' Example: with _Transparency 128, Color.Red is stored as ARGB (128,255,0,0).
                _TextColor = Color.FromArgb(_Transparency, Value)
            End Set
        End Property

        ''' <summary>
        ''' Sets or returnes the position of left bottom corner of the text figure in view
        ''' </summary>
        ''' <remarks>When setting the text figures data quality will be unchanged</remarks>
        Public Overrides Property Origin As PointF
            Get
                ' Reads and writes go through the origin conversion, so callers see a view
                ' position while _Origin keeps the stored form.
                Return CalcOriginToViewPosition(_Origin)
            End Get
            Set(value As PointF)
                _Origin = CalcViewPositionToOrigin(value)
            End Set
        End Property

        Public Overrides Property Dimensions As SizeF
            Get
                ' When the text is turned 90 or 270 degrees, width and height are reported
                ' swapped. Example: stored 200x40 reads as 40x200. The setter does not swap back.
                Dim Deg As Integer = _Degrees
                If Deg = 90 OrElse Deg = 270 Then Return New SizeF(_Dimensions.Height, _Dimensions.Width)
                Return _Dimensions
            End Get
            Set(value As SizeF)
                MyBase.Dimensions = value
            End Set
        End Property

    End Class

End Class
