' Extends WPImage's nested figure types with anchor-point arithmetic, a grid overlay, rotation
' helpers and an ellipse figure. FigureItem adds the offset named by a ContentAlignment anchor to
' a top-left point. CircleFigure keeps its origin in _Origin and converts it to and from the
' anchor's view position through CalcOriginToViewPosition and CalcViewPositionToOrigin whenever
' Origin, Dimensions or a drag-resize changes. GridFigure reads the host image's base item size,
' zoom factor and position rectangle, and draws lines every GridSize pixels or every GridSize of
' another unit converted through the image resolution. TransformHelper rotates points about an
' origin and bounds a rotated rectangle by its four rotated corners.
Option Strict On
Option Explicit On
Option Infer Off
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D

Partial Public Class WPImage
	Inherits System.Windows.Forms.UserControl

	Partial Public MustInherit Class FigureItem

		''' <summary>
		''' Adds the anchor's offset within the figure's own Dimensions to a top-left point; for
		''' example, Dimensions 40x20 with MiddleCenter turn (10,10) into (30,20). An alignment
		''' outside the nine named values falls through to Nothing, which for the PointF structure
		''' is (0,0).
		''' </summary>
		Public Function CalcOriginToViewPosition(Point As PointF, Alignment As System.Drawing.ContentAlignment) As PointF
			Dim Size As SizeF = Me.Dimensions
			Select Case Alignment
				Case ContentAlignment.TopLeft
					Return Point
				Case ContentAlignment.TopCenter
					Return New PointF(Point.X + Size.Width / 2, Point.Y)
				Case ContentAlignment.TopRight
					Return New PointF(Point.X + Size.Width, Point.Y)
				Case ContentAlignment.MiddleLeft
					Return New PointF(Point.X, Point.Y + Size.Height / 2)
				Case ContentAlignment.MiddleCenter
					Return New PointF(Point.X + Size.Width / 2, Point.Y + Size.Height / 2)
				Case ContentAlignment.MiddleRight
					Return New PointF(Point.X + Size.Width, Point.Y + Size.Height / 2)
				Case ContentAlignment.BottomLeft
					Return New PointF(Point.X, Point.Y + Size.Height)
				Case ContentAlignment.BottomCenter
					Return New PointF(Point.X + Size.Width / 2, Point.Y + Size.Height)
				Case ContentAlignment.BottomRight
					Return New PointF(Point.X + Size.Width, Point.Y + Size.Height)
			End Select
			Return Nothing
		End Function

		''' <summary>
		''' Uses the same offsets as the overload above, but takes the size from the caller instead
		''' of reading Dimensions.
		''' </summary>
		Public Function CalcOriginToViewPosition(Point As PointF, Size As SizeF, _
			Alignment As System.Drawing.ContentAlignment) As PointF
			Select Case Alignment
				Case ContentAlignment.TopLeft
					Return Point
				Case ContentAlignment.TopCenter
					Return New PointF(Point.X + Size.Width / 2, Point.Y)
				Case ContentAlignment.TopRight
					Return New PointF(Point.X + Size.Width, Point.Y)
				Case ContentAlignment.MiddleLeft
					Return New PointF(Point.X, Point.Y + Size.Height / 2)
				Case ContentAlignment.MiddleCenter
					Return New PointF(Point.X + Size.Width / 2, Point.Y + Size.Height / 2)
				Case ContentAlignment.MiddleRight
					Return New PointF(Point.X + Size.Width, Point.Y + Size.Height / 2)
				Case ContentAlignment.BottomLeft
					Return New PointF(Point.X, Point.Y + Size.Height)
				Case ContentAlignment.BottomCenter
					Return New PointF(Point.X + Size.Width / 2, Point.Y + Size.Height)
				Case ContentAlignment.BottomRight
					Return New PointF(Point.X + Size.Width, Point.Y + Size.Height)
			End Select
			Return Nothing
		End Function

		Public Function [Self] As FigureItem
			Return Me
		End Function

	End Class
	Public Class GridFigure
		Inherits FigureItem
		''' <summary>
		''' Pixel is the default; with any other unit, DrawFigure and ValidatePoint convert between
		''' that unit and pixels.
		''' </summary>
		Protected _Unit As Unit = Unit.Pixel
		Protected _GridSize As Double
		Public Sub New(ByVal GridSize As Double)
			' The spacing is stored as an absolute value, here, in the other constructors and in
			' the GridSize setter, so a negative argument yields the same grid as its positive
			' value.
			Me._GridSize = Math.Abs(GridSize)
			' Both hatch colours have alpha 64, so the checkerboard lines stay visible over light
			' and dark pixels alike.
			Pen = New Pen(New HatchBrush(HatchStyle.SmallCheckerBoard, Color.FromArgb(64, Color.Black), Color.FromArgb(64, Color.White)))
			MyBase.ReadOnly = True
		End Sub
		Public Sub New(ByVal GridSize As Double, ByVal Unit As Unit)
			Me._GridSize = Math.Abs(GridSize)
			Pen = New Pen(New HatchBrush(HatchStyle.SmallCheckerBoard, Color.FromArgb(64, Color.Black), Color.FromArgb(64, Color.White)))
			Me._Unit = Unit
			MyBase.ReadOnly = True
		End Sub
		Public Sub New(ByVal GridSize As Measure)
			Me._GridSize = Math.Abs(GridSize.Value)
			Me._Unit = GridSize.Unit
			Pen = New Pen(New HatchBrush(HatchStyle.SmallCheckerBoard, Color.FromArgb(64, Color.Black), Color.FromArgb(64, Color.White)))
			MyBase.ReadOnly = True
		End Sub
		Public Property GridSize As Double
			Get
				Return _GridSize
			End Get
			Set(ByVal value As Double)
				_GridSize = Math.Abs(value)
			End Set
		End Property

		Public Property Unit As Unit
			Get
				Return _Unit
			End Get
			Set(ByVal value As Unit)
				_Unit = value
			End Set
		End Property

		''' <summary>
		''' Readers always get True, because the setter discards its value. The base assignment in
		''' each constructor therefore does not change what this property reports.
		''' </summary>
		Public Overrides Property [ReadOnly] As Boolean
			Get
				Return True
			End Get
			Set(ByVal value As Boolean)
			End Set
		End Property

		''' <summary>
		''' A point counts as a hit only where both coordinates are exact multiples of the grid
		''' size, which means only on grid intersections; with a grid of 10, (20,30) hits and
		''' (20,31) misses.
		''' </summary>
		Public Overrides Function ContainsPoint(ByVal Point As Point) As Boolean
			Select Case Point.X Mod _GridSize
				Case 0.0F
					Select Case Point.Y Mod _GridSize
						Case 0.0F
							Return True
					End Select
			End Select
			Return False
		End Function

		Public Overrides Sub DrawFigure(ByVal Image As WPImage, ByVal graphics As Graphics)
			graphics.CompositingMode = Drawing2D.CompositingMode.SourceOver
			' Without a base item there is no size to cover, so nothing is drawn.
			If Image._BaseItem Is Nothing Then Exit Sub
			Dim _Measure As Size = Size.Truncate(Image._BaseItem.Dimensions)
			Dim rate As Double = Image.ZoomFactor
			' A zoom factor of -1 makes the scale come from the displayed width over the image
			' width; for example, 800 / 400 gives a rate of 2.
			If rate = -1 Then rate = Image._PositionRectangle.Width / _Measure.Width
			Select Case _Unit
				Case Unit.Pixel
					' Horizontal lines come first. The loop steps i through image rows in image
					' pixels and scales each row into view space; with grid 10, rate 2 and a Y
					' offset of 5, lines fall at y 5, 25, 45 and so on.
					Dim StartX As Integer = Image._PositionRectangle.X
					Dim width As Integer = CInt(_Measure.Width * rate) + StartX
					Dim Offset As Integer = Image._PositionRectangle.Y
					Dim Start As Integer
					Dim [End] As Integer
					Dim i As Integer
					[End] = _Measure.Height - 1
					For i = 0 To [End] Step CInt(Me.GridSize)
						Start = CInt((i * rate)) + Offset
						graphics.DrawLine(_Pen.Pen, StartX, Start, width, Start)
					Next i
					' The roles swap here: the Y offset and the scaled height now bound the
					' vertical lines, and the X offset positions them.
					StartX = Offset
					width = CInt(_Measure.Height * rate) + StartX
					Offset = Image._PositionRectangle.X
					[End] = _Measure.Width - 1
					For i = 0 To [End] Step CInt(Me.GridSize)
						Start = CInt((i * rate)) + Offset
						graphics.DrawLine(_Pen.Pen, Start, StartX, Start, width)
					Next i
				Case Else
					' The size is scaled into view pixels once. Each grid position in the chosen
					' unit is then converted to image pixels, scaled and offset.
					_Measure.Width = CInt(_Measure.Width * rate)
					_Measure.Height = CInt(_Measure.Height * rate)
					Dim pos1 As Integer = Image._PositionRectangle.X
					Dim pos2 As Integer = _Measure.Width + pos1
					Dim _start As Integer = Image._PositionRectangle.Y
					Dim _end As Integer = 0
					Dim _pos As Double = 0
					Dim _endPos As Integer = _Measure.Height - 1 + Image._PositionRectangle.Y
					Do
						_end = CInt(WPImage.ConvertToPixel(_pos, _Unit, Image._BaseItem.VerticalResolution) * rate) + _start
						_pos += Me.GridSize
						' The edge test comes after the increment but before drawing, so a
						' position past the displayed bottom edge ends the loop and is never
						' drawn.
						If _end > _endPos Then Exit Do
						graphics.DrawLine(_Pen.Pen, pos1, _end, pos2, _end)
					Loop
					_start = Image._PositionRectangle.X
					_end = 0
					_endPos = _Measure.Width - 1 + Image._PositionRectangle.X
					pos1 = Image._PositionRectangle.Y
					pos2 = _Measure.Height + pos1
					_pos = 0
					Do
						' Spacing along X uses the horizontal resolution, while the loop above
						' uses the vertical one for spacing along Y.
						_end = CInt(WPImage.ConvertToPixel(_pos, _Unit, Image._BaseItem.HorizontalResolution) * rate) + _start
						_pos += Me.GridSize
						If _end > _endPos Then Exit Do
						graphics.DrawLine(_Pen.Pen, _end, pos1, _end, pos2)
					Loop
			End Select
		End Sub

		Public Overrides Sub DrawSelectedFigure(ByVal Image As WPImage, ByVal Graphics As Graphics, ByVal Brush As Brush, ByVal PinSize As Integer)
		End Sub

		Public Overrides Sub Rotate(ByVal Center As SizeF, ByVal Angle As Integer)
		End Sub

		''' <summary>
		''' Snaps a view point down onto the grid. In pixels, the remainder is subtracted, so grid
		''' 10 turns (23,47) into (20,40). In other units the point is converted to that unit,
		''' truncated to a whole number of grid steps and converted back, which moves negative
		''' coordinates toward zero.
		''' </summary>
		Public Function ValidatePoint(ByVal Image As WPImage, ByVal Point As Point) As Point
			Select Case _Unit
				Case Unit.Pixel
					Return New Point(CInt(Point.X - (Point.X) Mod GridSize), CInt(Point.Y - (Point.Y) Mod GridSize))
				Case Else
					Dim p As PointF = Image.ConvertToUnit(Point, _Unit)
					p = New PointF(CSng(Math.Truncate(p.X / Me.GridSize) * Me.GridSize), CSng(Math.Truncate(p.Y / Me.GridSize) * Me.GridSize))
					Return Image.ConvertToPixel(p, _Unit)
			End Select
		End Function

		Public Overrides Function Clone() As FigureItem
			' The constructor copies the spacing and the unit, and BaseClone then copies the state
			' held by the base class.
			Dim figure As New GridFigure(Me._GridSize, Me._Unit)
			BaseClone(figure)
			Return figure
		End Function

		Public Overrides Sub ClearMemory()
		End Sub

		Public Overrides Function DrawingRegion(ByVal Image As WPImage, ByVal Graphics As Graphics) As System.Drawing.Region
			Return New Region()
		End Function
	End Class

	Public Class TransformHelper

		''' <summary>
		''' Rotates a point around an origin by an angle in degrees
		''' </summary>
		Public Shared Function RotatePoint(Origin As PointF, Point As PointF, Angle As Single) As PointF
			' Works in polar form: it measures the point's distance and angle from the origin,
			' adds Angle, and converts back to a point.
			Dim dy, dx As Double
			dy = (Point.Y - Origin.Y)
			dx = (Point.X - Origin.X)

			Dim Distance As Double = (dx ^ 2 + dy ^ 2) ^ 0.5
			Dim NewAngle As Double

			' The axis cases are settled without calling Atan, which avoids a division by zero; a
			' point equal to the origin is returned unchanged.
			Select Case dx
				Case 0
					Select Case System.Math.Sign(dy)
						Case -1 : NewAngle = 270
						Case 0 : Return Point
						Case 1 : NewAngle = 90
					End Select
				Case Else
					Select Case dy
						Case 0
							Select Case System.Math.Sign(dx)
								Case -1 : NewAngle = 180
								Case 0
								Case 1 : NewAngle = 0
							End Select
						Case Else
							' Atan only returns angles between -90 and 90, so the signs of dx and
							' dy pick the quadrant. For dx=-1, dy=1, Atan gives -45 and dy is
							' positive, so the angle becomes 135. For dx=-1, dy=-1, Atan gives 45
							' and dy is negative, so the angle becomes 225.
							NewAngle = System.Math.Atan(dy / dx) / Math.PI * 180
							If NewAngle < 0 Then
								If dy < 0 Then
									NewAngle = NewAngle + 360
								Else
									NewAngle += 180
								End If
							ElseIf dy < 0 Then
								NewAngle += 180
							End If
					End Select
			End Select

			NewAngle += Angle

			' Normalises the sum into the range 0 to under 360 before converting to radians.
			Do While NewAngle < 0
				NewAngle += 360
			Loop
			Do While NewAngle >= 360
				NewAngle -= 360
			Loop
			Dim radians As Double = NewAngle * Math.PI / 180

			' In GDI+ coordinates Y grows downward, so a positive Angle turns the point clockwise
			' on screen.
			Return New PointF(CSng(Distance * Math.Cos(radians)) + Origin.X, CSng(Distance * Math.Sin(radians)) + Origin.Y)

		End Function

		''' <summary>
		''' Rotates all four corners about the origin and takes their extreme coordinates. For
		''' example, a 10x10 rectangle at (0,0) turned 90 degrees about (0,0) has corners (0,0),
		''' (0,10), (-10,0) and (-10,10), which gives the bounds (-10,0,10,10).
		''' </summary>
		Public Shared Function BoundsOfRotatedRectangle(ByVal origin As PointF, ByVal rect As RectangleF, ByVal r As Single) As RectangleF
			' determine how many degrees we're rotating
			Dim degrees As Single = r Mod 360.0F

			' return original bounds for uninteresting rotations
			If (degrees = 0.0F) Then
				' Any multiple of 360, including 360 itself and negative multiples, returns the
				' rectangle unchanged.
				Return rect
			End If

			' rotate in place
			Dim points As System.Drawing.PointF() = New System.Drawing.PointF(3) {}
			points(0) = RotatePoint(origin, rect.Location, r)
			points(1) = RotatePoint(origin, New PointF(rect.Right, rect.Top), r)
			points(2) = RotatePoint(origin, New PointF(rect.Left, rect.Bottom), r)
			points(3) = RotatePoint(origin, New PointF(rect.Right, rect.Bottom), r)

			' figure out the new enclosing bounds
			Dim minX As Single = points(0).X
			Dim maxX As Single = points(0).X
			Dim minY As Single = points(0).Y
			Dim maxY As Single = points(0).Y
			For i As Integer = 1 To 3
				minX = System.Math.Min(minX, points(i).X)
				maxX = System.Math.Max(maxX, points(i).X)
				minY = System.Math.Min(minY, points(i).Y)
				maxY = System.Math.Max(maxY, points(i).Y)
			Next

			Return New RectangleF(minX, minY, maxX - minX, maxY - minY)
		End Function
	End Class

	<Serializable> _
	Partial Public Class CircleFigure
		Inherits FigureItem
		''' <summary>
		''' When True, SetSizePoint always keeps the width and height equal.
		''' </summary>
		Public Property IsCircle As Boolean = True
		Private Sub New()
		End Sub
		''' <summary>
		''' Point is taken as the anchor's view position. _Dimensions is assigned before the
		''' conversion, the same order the Dimensions setter uses when it rebuilds _Origin.
		''' </summary>
		Public Sub New(ByVal Point As Point, ByVal Size As Size, ByVal Pen As Pen, ByVal Name As String, Optional ByVal TempLine As Boolean = False)
			Me.ReadOnly = TempLine
			Me._Name = Name
			Me._Dimensions = Size
			Me._Origin = CalcViewPositionToOrigin(Point)
			Me.Pen = Pen
		End Sub

		''' <summary>
		''' Callers see the anchor's view position, while _Origin holds the stored origin.
		''' </summary>
		Public Overrides Property Origin As PointF
			Get
				Return CalcOriginToViewPosition(_Origin)
			End Get
			Set(ByVal value As PointF)
				_Origin = CalcViewPositionToOrigin(value)
			End Set
		End Property

		Public Overrides Property Dimensions As SizeF
			Get
				Return _Dimensions
			End Get
			Set(ByVal value As SizeF)
				' The anchor point is captured before the size changes, and _Origin is then
				' rebuilt from it so the anchor stays in place. TopLeft is skipped because that
				' alignment adds no offset.
				Dim LOrigin As PointF = CalcOriginToViewPosition(_Origin)
				_Dimensions = value
				Select Case Me.OriginPosition
					Case Drawing.ContentAlignment.TopLeft
					Case Else
						_Origin = CalcViewPositionToOrigin(LOrigin)
				End Select
			End Set
		End Property

		''' <summary>
		''' Resizes by dragging to Value. The drag target is clamped to the anchor's side, the
		''' distance from the anchor is measured, and that distance is turned into a size according
		''' to the anchor. The method always returns True.
		''' </summary>
		Public Overrides Function SetSizePoint(ByVal Value As Point, Optional ByVal Type As WPImage.ChangeFigureMode = ChangeFigureMode.Resize, Optional constrained As Boolean = False) As Boolean
			constrained = constrained Or _IsCircle
			Dim newSize As SizeF
			Dim viewOrigin As PointF = CalcOriginToViewPosition(_Origin)
			Dim target As PointF = CType(Value, PointF)
			Select Case Me.OriginPosition
				Case Drawing.ContentAlignment.TopLeft
					' The clamping stops a drag from crossing the anchor; with a TopLeft anchor at
					' (10,10), a drag to (5,30) becomes (10,30), giving a size of 0x20.
					If target.X < viewOrigin.X Then target.X = viewOrigin.X
					If target.Y < viewOrigin.Y Then target.Y = viewOrigin.Y
				Case Drawing.ContentAlignment.TopCenter
					If target.Y < viewOrigin.Y Then target.Y = viewOrigin.Y
				Case Drawing.ContentAlignment.TopRight
					If target.X > viewOrigin.X Then target.X = viewOrigin.X
					If target.Y < viewOrigin.Y Then target.Y = viewOrigin.Y
				Case Drawing.ContentAlignment.MiddleLeft
					If target.X < viewOrigin.X Then target.X = viewOrigin.X
				Case Drawing.ContentAlignment.MiddleRight
					If target.X > viewOrigin.X Then target.X = viewOrigin.X
				Case Drawing.ContentAlignment.BottomLeft
					If target.X < viewOrigin.X Then target.X = viewOrigin.X
					If target.Y > viewOrigin.Y Then target.Y = viewOrigin.Y
				Case Drawing.ContentAlignment.BottomCenter
					If target.Y > viewOrigin.Y Then target.Y = viewOrigin.Y
				Case Drawing.ContentAlignment.BottomRight
					If target.X > viewOrigin.X Then target.X = viewOrigin.X
					If target.Y > viewOrigin.Y Then target.Y = viewOrigin.Y
			End Select

			newSize = New SizeF(Math.Abs(target.X - viewOrigin.X), Math.Abs(target.Y - viewOrigin.Y))

			Select Case CType(OriginPosition, System.Drawing.ContentAlignment)
				Case _
							Drawing.ContentAlignment.TopLeft, Drawing.ContentAlignment.TopRight, _
							Drawing.ContentAlignment.BottomLeft, Drawing.ContentAlignment.BottomRight
					' From a corner anchor, the distance is the full size; the constrained form
					' uses the larger side for both width and height.
					If constrained Then
						Me._Dimensions.Width = CInt(Math.Max(newSize.Width, newSize.Height))
						_Dimensions.Height = _Dimensions.Width
					Else
						_Dimensions = CType(Size.Round(newSize), System.Drawing.SizeF)
					End If
				' From an edge-centre anchor, the distance across the edge is the full height,
				' while the distance along the edge is doubled because the anchor sits mid-edge.
				Case Drawing.ContentAlignment.TopCenter, Drawing.ContentAlignment.BottomCenter
					_Dimensions.Height = CInt(newSize.Height)
					If constrained = True Then
						_Dimensions.Width = _Dimensions.Height
					Else
						_Dimensions.Width = CInt(newSize.Width * 2)
					End If
				Case Drawing.ContentAlignment.MiddleLeft, Drawing.ContentAlignment.MiddleRight
					_Dimensions.Width = CInt(newSize.Width)
					If constrained = True Then
						_Dimensions.Height = _Dimensions.Width
					Else
						_Dimensions.Height = CInt(newSize.Height * 2)
					End If
				' From a centre anchor, the constrained form treats the straight-line distance as
				' a radius, so an offset of (3,4) yields 10x10; otherwise each half-extent is
				' doubled.
				Case Drawing.ContentAlignment.MiddleCenter
					If constrained = True Then
						newSize.Width = CSng((Math.Pow(newSize.Width ^ 2 + newSize.Height ^ 2, 0.5) * 2))
						newSize.Height = newSize.Width
					Else
						newSize.Width = newSize.Width * 2
						newSize.Height = newSize.Height * 2
					End If
					_Dimensions = CType(Size.Round(newSize), System.Drawing.SizeF)
			End Select
			' Rebuilds the stored origin from the unchanged anchor point, so the anchor stays
			' fixed while the size changes.
			_Origin = CalcViewPositionToOrigin(viewOrigin)
			Return True
		End Function

		Public Overrides Sub PrintFigure(ByVal Page As PageSettings, ByVal Graphics As Graphics)
			' Draws the ellipse from the stored _Origin and _Dimensions, with no zoom or view
			' offset applied and without reading Page.
			Graphics.DrawEllipse(_Pen.Pen, New RectangleF(_Origin, _Dimensions))
		End Sub

	End Class

End Class
