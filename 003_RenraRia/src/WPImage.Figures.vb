' Part of the abstract FigureItem class, the base for figures placed on a WPImage control. A
' figure's box is held as _Origin (top-left) plus _Dimensions, and Bounds, Center, ClientRectangle
' and the origin properties all read or rewrite that pair. OriginPosition picks which of nine
' points of the box callers treat as the figure's position, and the CalcViewPositionToOrigin and
' CalcOriginToViewPosition pairs convert between that point and the top-left corner. A second,
' scaled placement (_ScaleOrigin and _ScaleFactor) is turned into view rectangles with the
' control's zoom factor, and mouse moves shift either placement depending on ScaleWork.
#Region "Imports"

Imports System
Imports System.Math
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Drawing.Imaging
Imports System.Windows.Forms

#End Region 'Imports

Partial Public Class WPImage
    Inherits UserControl


#Region "InnerTypes"

    Partial Public MustInherit Class FigureItem
        ''' <summary>
        ''' Backing field for IsTemplate; within this class it is only read and written through that
        ''' property.
        ''' </summary>
        Private _IsTemplate As Boolean

        ''' <summary>
        ''' Converts twips to pixels, with 1440 twips to an inch: dpiX and dpiY are the horizontal and
        ''' vertical pixels per inch. A width of 2880 twips at dpiX = 96 becomes 192 pixels. The pen
        ''' width is scaled by dpiX only. Clearing _IsWorld makes a second call do nothing, so values
        ''' are never divided twice.
        ''' </summary>
        Public Overridable Sub ConvertToPixel(ByVal dpiX As Double, ByVal dpiY As Double)
            If _IsWorld Then
                If _Pen IsNot Nothing Then
                    _Pen.Width = CSng(_Pen.Width * dpiX / 1440.0)
                    _Pen.Update()
                End If
                _Dimensions.Width = (CSng(_Dimensions.Width * dpiX / 1440.0))
                _Dimensions.Height = (CSng(_Dimensions.Height * dpiY / 1440.0))
                _Origin.X = (CSng(_Origin.X * dpiX / 1440.0))
                _Origin.Y = (CSng(_Origin.Y * dpiY / 1440.0))
                _IsWorld = False
            End If
        End Sub 'ConvertToPixel

        ''' <summary>
        ''' Brings any whole angle into [0, 360) by adding or subtracting 360 one step at a time:
        ''' -30 becomes 330 and 725 becomes 5. The loops run about |Angle| / 360 times, so very
        ''' large inputs take proportionally longer.
        ''' </summary>
        Protected Shared Function NormalizeAngle(ByVal Angle As Integer) As Integer
            While Angle < 0
                Angle += 360
            End While
            While Angle >= 360
                Angle -= 360
            End While
            Return Angle
        End Function 'NormalizeAngle

        ''' <summary>
        ''' Single version of NormalizeAngle, with the result in [0, 360).
        ''' </summary>
        Protected Shared Function NormalizeAngle(ByVal Angle As Single) As Single
            ' A fractional angle keeps its fraction: -0.5 becomes 359.5.
            While Angle < 0
                Angle += 360
            End While
            While Angle >= 360
                Angle -= 360
            End While
            Return Angle
        End Function 'NormalizeAngle

        ''' <summary>
        ''' Setting this only changes how later Calc* calls and the ClientOrigin and OriginOfBounds
        ''' properties interpret a position; _Origin itself is not moved.
        ''' </summary>
        Public Overridable Property OriginPosition() As ContentAlignment
            Get
                Return _OriginPosition
            End Get
            Set(ByVal value As ContentAlignment)
                _OriginPosition = value
            End Set
        End Property 'OriginPosition

        ''' <summary>
        ''' A hidden figure draws nothing. A selected one is drawn by DrawSelectedFigure with the
        ''' erase brush and Width, any other by DrawFigure.
        ''' </summary>
        Public Overridable Sub DrawAutoSelectFigure(ByVal wp As WPImage, ByVal g As Graphics, ByVal [erase] As Brush, ByVal Width As Integer)
            If _Visible Then
                If _Selected Then
                    DrawSelectedFigure(wp, g, [erase], Width)
                Else
                    DrawFigure(wp, g)
                End If
            End If
        End Sub 'DrawAutoSelectFigure

        ''' <summary>
        ''' The base version draws nothing on the printer Graphics.
        ''' </summary>
        Public Overridable Sub PrintFigure(ByVal Page As PageSettings, ByVal Graphics As Drawing.Graphics)
        End Sub 'PrintFigure

        ''' <summary>
        ''' Maps point o inside a box of size s to where it lands after turning the box by a
        ''' degrees. With s = 100x50 and o = (10,20): 90 gives (20,90), 180 gives (90,30), 270 gives
        ''' (30,10). Any other angle, 0 included, returns Nothing, which for the PointF structure is
        ''' (0,0).
        ''' </summary>
        Protected Function RotatePointRel(ByVal s As SizeF, ByVal a As Integer, ByVal o As PointF) As PointF
            Select Case (a)
                Case 90
                    Return New PointF(o.Y, s.Width - o.X)
                Case 180
                    Return New PointF(s.Width - o.X, s.Height - o.Y)
                Case 270
                    Return New PointF(s.Height - o.Y, o.X)
            End Select
            Return Nothing
        End Function 'RotatePointRel

        Public ReadOnly Property Name() As String
            Get
                Return _Name
            End Get
        End Property

        ''' <summary>
        ''' In this class the area used for actions is the same rectangle as Bounds.
        ''' </summary>
        Public Overridable ReadOnly Property ActionBounds As RectangleF
            Get
                Return Bounds
            End Get
        End Property 'ActionBounds

        ''' <summary>
        ''' The midpoint of Bounds: origin (10,20) with size 40x30 gives (30,35). Setting the center
        ''' keeps the size and moves only the origin, so assigning (100,100) to that figure puts
        ''' _Origin at (80,85).
        ''' </summary>
        Public Overridable Property Center As PointF
            Get
                Return New PointF(_Origin.X + _Dimensions.Width / 2.0F, _Origin.Y + _Dimensions.Height / 2.0F)
            End Get
            Set(value As PointF) ' GroupFigure overrides it with a setter
                _Origin = New PointF(value.X - _Dimensions.Width / 2.0F, value.Y - _Dimensions.Height / 2.0F)
            End Set
        End Property 'Center

        ''' <summary>
        ''' The setter passes the value through Rectangle.Ceiling, which rounds X, Y, Width and
        ''' Height up to whole numbers. So (1.2, 3.5, 10.1, 4.0) is stored as (2, 4, 11, 4).
        ''' </summary>
        Public Overridable Property ClientRectangle As RectangleF
            Get
                Return Bounds
            End Get
            Set(ByVal Value As RectangleF)
                Bounds = Rectangle.Ceiling(Value)
            End Set
        End Property 'ClientRectangle

        ''' <summary>
        ''' The getter reports the OriginPosition anchor of the Bounds rectangle rather than its
        ''' top-left corner.
        ''' </summary>
        Public Overridable Property ClientOrigin As PointF
            Get
                Dim pos = Bounds
                Return CalcOriginToViewPosition(pos.Location, pos.Size)
            End Get
            Set(ByVal Value As PointF)
                Dim pos = ClientRectangle
                ' The given anchor is turned back into a top-left corner using the ClientRectangle
                ' size. With MiddleCenter and size 40x30, the value (100,100) becomes (80,85).
                Value = CalcViewPositionToOrigin(Value, pos.Size)
                ' mo keeps the distance between _Origin and the rectangle's corner, so a subclass
                ' whose ClientRectangle is not at _Origin keeps that offset. In this class the two
                ' coincide, so mo is (0,0) and _Origin becomes the computed corner.
                Dim mo = New SizeF(_Origin.X - pos.X, _Origin.Y - pos.Y)
                _Origin.X = Value.X + mo.Width
                _Origin.Y = Value.Y + mo.Height
            End Set
        End Property 'ClientOrigin

        Public Overridable Property Origin As PointF
            Get
                Return _Origin
            End Get
            Set(ByVal value As PointF)
                _Origin = value
            End Set
        End Property 'Origin

        ''' <summary>
        ''' Works like ClientOrigin, but it reads Bounds and goes through the overridable Origin
        ''' property, so an override of Origin sees the new position.
        ''' </summary>
        Public Overridable Property OriginOfBounds As PointF
            Get
                Dim pos = Bounds
                Return CalcOriginToViewPosition(pos.Location, pos.Size)
            End Get
            Set(ByVal value As PointF)
                Dim pos = Bounds
                value = CalcViewPositionToOrigin(value, pos.Size)
                Dim dif = Origin
                Dim mo = New SizeF(dif.X - pos.X, dif.Y - pos.Y)
                Origin = New PointF(value.X + mo.Width, value.Y + mo.Height)
            End Set
        End Property 'OriginOfBounds

        ''' <summary>
        ''' Always the stored top-left corner, whatever OriginPosition is set to.
        ''' </summary>
        Public Overridable ReadOnly Property UpperLeft As PointF
            Get
                Return _Origin
            End Get
        End Property 'UpperLeft

        Public Overridable Property IsTemplate As Boolean
            Get
                Return _IsTemplate
            End Get
            Set(ByVal value As Boolean)
                _IsTemplate = value
            End Set
        End Property 'IsTemplate

        ''' <summary>
        ''' Origin und Dimensions des Bildes zusammengefaßt
        ''' </summary>
        ''' <value>Rechteck in Bildkoordinaten</value>
        Public Overridable Property Bounds As RectangleF
            Get
                ' The setter replaces position and size together, and ClientRectangle,
                ' ClientOrigin and OriginOfBounds all pass through this property.
                Return New RectangleF(_Origin, _Dimensions)
            End Get
            Set(ByVal value As RectangleF)
                _Origin = value.Location
                _Dimensions = value.Size
            End Set
        End Property 'Bounds

        ''' <summary>
        ''' Dimensions des Bildes
        ''' </summary>
        ''' <value>Größe in Bildkoordinaten</value>
        Public Overridable Property Dimensions As SizeF
            Get
                Return _Dimensions
            End Get
            Set(ByVal value As SizeF)
                _Dimensions = value
            End Set
        End Property 'Dimensions

        ''' <summary>
        ''' The getter unwraps the Pen held by the PenSerializeable wrapper, or returns Nothing when
        ''' none is set. Each assignment builds a new wrapper, so PenProperties returns a different
        ''' object after every set.
        ''' </summary>
        Public Overridable Property Pen() As Pen
            Get
                Return If(_Pen Is Nothing, Nothing, _Pen.Pen)
            End Get
            Set(ByVal value As Pen)
                _Pen = New PenSerializeable(value)
            End Set
        End Property 'Pen

        Public ReadOnly Property PenProperties() As PenSerializeable
            Get
                Return _Pen
            End Get
        End Property 'PenProperties

        ''' <summary>
        ''' Name is read-only, so this method is the only way in this class to change _Name.
        ''' </summary>
        Public Sub SetName(ByVal Name As String)
            _Name = Name
        End Sub 'SetName

        ''' <summary>
        ''' Returns the runtime type, so a derived figure reports its own class rather than
        ''' FigureItem.
        ''' </summary>
        Public Function Type() As System.Type
            Return Me.GetType()
        End Function 'Type

        Public Overridable Property Selected As Boolean
            Get
                Return (_Selected)
            End Get
            Set(ByVal Value As Boolean)
                _Selected = Value
            End Set
        End Property 'Selected

        Public Overridable Property ScaleOrigin() As Point
            Get
                Return (_ScaleOrigin)
            End Get
            Set(ByVal Value As Point)
                _ScaleOrigin = Value
            End Set
        End Property 'ScaleOrigin

        Public Overridable Property ScaleFactor() As Single
            Get
                Return (_ScaleFactor)
            End Get
            Set(ByVal Value As Single)
                _ScaleFactor = Value
                ' The factor is kept above zero: 0, -2 or 0.05 are all stored as 0.1. This keeps
                ' ScaleCalcFactors from returning zero because of the factor alone.
                If _ScaleFactor <= 0.1 Then _ScaleFactor = 0.1F
            End Set
        End Property 'ScaleFactor

        Public Property ScaleWork As Boolean
            Get
                Return _ScaleWork
            End Get
            Set(ByVal value As Boolean)
                ' The assignment is ignored unless CanScaleWork is True. The base CanScaleWork
                ' returns False, so in this class ScaleWork keeps its current value.
                If CanScaleWork Then
                    _ScaleWork = value
                End If
            End Set
        End Property 'ScaleWork

        ''' <summary>
        ''' A zoom of -1 in the control means the value is taken from GetZoomFactor instead.
        ''' ScaleOrigin and Dimensions are multiplied by zoom * ScaleFactor and rounded by CInt.
        ''' With zoom 2, factor 1.5, ScaleOrigin (10,20) and size 40x30, the result is (30, 60, 120,
        ''' 90).
        ''' </summary>
        Public Overridable Function ScaledToViewRectangle(ByVal wp As WPImage) As Rectangle
            Dim zoom As Double = wp._ZoomFaktor
            Select Case zoom
                Case -1
                    zoom = wp.GetZoomFactor
            End Select
            Return New Rectangle(CInt(_ScaleOrigin.X * zoom * _ScaleFactor), CInt(_ScaleOrigin.Y * zoom * _ScaleFactor), CInt(_Dimensions.Width * zoom * _ScaleFactor), CInt(_Dimensions.Height * zoom * _ScaleFactor))
        End Function 'ScaledToViewRectangle

        ''' <summary>
        ''' Uses the same zoom rule as ScaledToViewRectangle and returns one combined factor for
        ''' both axes. The result is the divisor that SetScaledOriginByView uses.
        ''' </summary>
        Public Overridable Function ScaleCalcFactors(ByVal wp As WPImage) As PointF
            Dim zoom As Double = wp._ZoomFaktor
            Select Case zoom
                Case -1
                    zoom = wp.GetZoomFactor
            End Select
            Return New PointF(CSng(zoom * _ScaleFactor), CSng(zoom * _ScaleFactor))
        End Function 'ScaleCalcFactors

        ''' <summary>
        ''' Gegenstück zu ScaledToViewRectangle: setzt ScaleOrigin aus einer Position in der Ansicht.
        ''' </summary>
        Public Overridable Sub SetScaledOriginByView(ByVal wp As WPImage, ByVal p As Point)
            Dim f As PointF = ScaleCalcFactors(wp)
            ' A zero factor, which can only come from a zero zoom, leaves ScaleOrigin unchanged
            ' instead of dividing by zero.
            If f.X = 0 OrElse f.Y = 0 Then Return
            ' Inverse of the origin part of ScaledToViewRectangle: with zoom 2 and factor 1.5, the
            ' view point (30,60) gives ScaleOrigin (10,20).
            _ScaleOrigin = New Point(CInt(p.X / f.X), CInt(p.Y / f.Y))
        End Sub 'SetScaledOriginByView

        ''' <summary>
        ''' The base figure cannot be resized this way and reports False for no change.
        ''' </summary>
        Public Overridable Function SetSizePoint(ByVal Value As Point, Optional ByVal Type As ChangeFigureMode = ChangeFigureMode.Resize, Optional down As Boolean = False) As Boolean
            Return False
        End Function 'SetSizePoint

        ''' <summary>
        ''' The base figure starts no change mode on mouse down.
        ''' </summary>
        Public Overridable Function WorkMouseDown(ByVal Cursor As Cursor, ByVal Mode_Renamed As ChangeFigureMode) As ChangeFigureMode
            Return ChangeFigureMode.None
        End Function 'WorkMouseDown

        ''' <summary>
        ''' The base figure always shows the default cursor.
        ''' </summary>
        Public Overridable Function WorkMouseCursor(ByVal MouseLocation As Point, ByVal FigureBounds As Rectangle, ByVal e As MouseEventArgs) As Cursor
            Return Cursors.Default
        End Function 'WorkMouseCursor

        ''' <summary>
        ''' The same offset moves the scaled placement when ScaleWork is on and the normal one
        ''' otherwise. The return value tells the caller which one changed: True means ScaleOrigin
        ''' moved and _Origin is untouched. An offset of (5,-3) moves _Origin (10,20) to (15,17).
        ''' </summary>
        Public Overridable Function WorkMouseMove(ByVal Offset As Size, ByVal wp As WPImage) As Boolean
            If _ScaleWork Then
                _ScaleOrigin += Offset
                Return True
            Else
                _Origin += Offset
                Return False
            End If
        End Function 'WorkMouseMove

        Public Overridable ReadOnly Property CanScaleWork As Boolean
            Get
                Return False
            End Get
        End Property 'CanScaleWork

        ''' <summary>
        ''' Turns the anchor point chosen by OriginPosition into the top-left corner by subtracting
        ''' none, half or all of the width and height. With BottomRight and size 40x30, (100,100)
        ''' gives (60,70). An alignment outside the nine cases reaches End Select without a Return,
        ''' so the default (0,0) is returned.
        ''' </summary>
        Public Function CalcViewPositionToOrigin(ByVal pos As PointF) As PointF
            Dim FigureSize = Dimensions
            Select Case _OriginPosition
                Case ContentAlignment.TopLeft
                    Return pos 'Nichts tun
                Case ContentAlignment.TopCenter
                    Return New PointF(pos.X - FigureSize.Width / 2, pos.Y)
                Case ContentAlignment.TopRight
                    Return New PointF(pos.X - FigureSize.Width, pos.Y)

                Case ContentAlignment.MiddleLeft
                    Return New PointF(pos.X, pos.Y - FigureSize.Height / 2)
                Case ContentAlignment.MiddleCenter
                    Return New PointF(pos.X - FigureSize.Width / 2, pos.Y - FigureSize.Height / 2)
                Case ContentAlignment.MiddleRight
                    Return New PointF(pos.X - FigureSize.Width, pos.Y - FigureSize.Height / 2)

                Case ContentAlignment.BottomLeft
                    Return New PointF(pos.X, pos.Y - FigureSize.Height)
                Case ContentAlignment.BottomCenter
                    Return New PointF(pos.X - FigureSize.Width / 2, pos.Y - FigureSize.Height)
                Case ContentAlignment.BottomRight
                    Return New PointF(pos.X - FigureSize.Width, pos.Y - FigureSize.Height)
            End Select
        End Function 'CalcViewPositionToOrigin

        ''' <summary>
        ''' Same mapping, but with a given size instead of Dimensions. ClientOrigin and
        ''' OriginOfBounds use this overload so the mapping matches the rectangle they read.
        ''' </summary>
        Public Function CalcViewPositionToOrigin(ByVal pos As PointF, ByVal FigureSize As SizeF) As PointF
            Select Case _OriginPosition
                Case ContentAlignment.TopLeft
                    Return pos 'Nichts tun
                Case ContentAlignment.TopCenter
                    Return New PointF(pos.X - FigureSize.Width / 2, pos.Y)
                Case ContentAlignment.TopRight
                    Return New PointF(pos.X - FigureSize.Width, pos.Y)

                Case ContentAlignment.MiddleLeft
                    Return New PointF(pos.X, pos.Y - FigureSize.Height / 2)
                Case ContentAlignment.MiddleCenter
                    Return New PointF(pos.X - FigureSize.Width / 2, pos.Y - FigureSize.Height / 2)
                Case ContentAlignment.MiddleRight
                    Return New PointF(pos.X - FigureSize.Width, pos.Y - FigureSize.Height / 2)

                Case ContentAlignment.BottomLeft
                    Return New PointF(pos.X, pos.Y - FigureSize.Height)
                Case ContentAlignment.BottomCenter
                    Return New PointF(pos.X - FigureSize.Width / 2, pos.Y - FigureSize.Height)
                Case ContentAlignment.BottomRight
                    Return New PointF(pos.X - FigureSize.Width, pos.Y - FigureSize.Height)
            End Select
        End Function 'CalcViewPositionToOrigin

        ''' <summary>
        ''' Same mapping with a given alignment instead of OriginPosition, still using the figure's
        ''' own Dimensions.
        ''' </summary>
        Public Function CalcViewPositionToOrigin(ByVal pos As PointF, ByVal alignment As ContentAlignment) As PointF
            Dim FigureSize = Dimensions
            Select Case alignment
                Case ContentAlignment.TopLeft
                    Return pos 'Nichts tun
                Case ContentAlignment.TopCenter
                    Return New PointF(pos.X - FigureSize.Width / 2, pos.Y)
                Case ContentAlignment.TopRight
                    Return New PointF(pos.X - FigureSize.Width, pos.Y)

                Case ContentAlignment.MiddleLeft
                    Return New PointF(pos.X, pos.Y - FigureSize.Height / 2)
                Case ContentAlignment.MiddleCenter
                    Return New PointF(pos.X - FigureSize.Width / 2, pos.Y - FigureSize.Height / 2)
                Case ContentAlignment.MiddleRight
                    Return New PointF(pos.X - FigureSize.Width, pos.Y - FigureSize.Height / 2)

                Case ContentAlignment.BottomLeft
                    Return New PointF(pos.X, pos.Y - FigureSize.Height)
                Case ContentAlignment.BottomCenter
                    Return New PointF(pos.X - FigureSize.Width / 2, pos.Y - FigureSize.Height)
                Case ContentAlignment.BottomRight
                    Return New PointF(pos.X - FigureSize.Width, pos.Y - FigureSize.Height)
            End Select
        End Function 'CalcViewPositionToOrigin

        ''' <summary>
        ''' Same mapping with both size and alignment given, so the result does not depend on the
        ''' figure's state at all.
        ''' </summary>
        Public Function CalcViewPositionToOrigin(ByVal pos As PointF, ByVal FigureSize As SizeF, ByVal origin As ContentAlignment) As PointF
            Select Case origin
                Case ContentAlignment.TopLeft
                    Return pos 'Nichts tun
                Case ContentAlignment.TopCenter
                    Return New PointF(pos.X - FigureSize.Width / 2, pos.Y)
                Case ContentAlignment.TopRight
                    Return New PointF(pos.X - FigureSize.Width, pos.Y)

                Case ContentAlignment.MiddleLeft
                    Return New PointF(pos.X, pos.Y - FigureSize.Height / 2)
                Case ContentAlignment.MiddleCenter
                    Return New PointF(pos.X - FigureSize.Width / 2, pos.Y - FigureSize.Height / 2)
                Case ContentAlignment.MiddleRight
                    Return New PointF(pos.X - FigureSize.Width, pos.Y - FigureSize.Height / 2)

                Case ContentAlignment.BottomLeft
                    Return New PointF(pos.X, pos.Y - FigureSize.Height)
                Case ContentAlignment.BottomCenter
                    Return New PointF(pos.X - FigureSize.Width / 2, pos.Y - FigureSize.Height)
                Case ContentAlignment.BottomRight
                    Return New PointF(pos.X - FigureSize.Width, pos.Y - FigureSize.Height)
            End Select
        End Function 'CalcViewPositionToOrigin

        ''' <summary>
        ''' Inverse of CalcViewPositionToOrigin: it adds the same fractions of the size to the
        ''' top-left corner. With TopCenter and size 40x30, (60,70) gives (80,70), and feeding that
        ''' back into CalcViewPositionToOrigin returns (60,70). An alignment outside the nine cases
        ''' returns (0,0).
        ''' </summary>
        Public Function CalcOriginToViewPosition(ByVal pos As PointF) As PointF
            Dim FigureSize = Dimensions
            Select Case _OriginPosition
                Case ContentAlignment.TopLeft
                    Return pos 'Nichts tun
                Case ContentAlignment.TopCenter
                    Return New PointF(pos.X + FigureSize.Width / 2, pos.Y)
                Case ContentAlignment.TopRight
                    Return New PointF(pos.X + FigureSize.Width, pos.Y)

                Case ContentAlignment.MiddleLeft
                    Return New PointF(pos.X, pos.Y + FigureSize.Height / 2)
                Case ContentAlignment.MiddleCenter
                    Return New PointF(pos.X + FigureSize.Width / 2, pos.Y + FigureSize.Height / 2)
                Case ContentAlignment.MiddleRight
                    Return New PointF(pos.X + FigureSize.Width, pos.Y + FigureSize.Height / 2)

                Case ContentAlignment.BottomLeft
                    Return New PointF(pos.X, pos.Y + FigureSize.Height)
                Case ContentAlignment.BottomCenter
                    Return New PointF(pos.X + FigureSize.Width / 2, pos.Y + FigureSize.Height)
                Case ContentAlignment.BottomRight
                    Return New PointF(pos.X + FigureSize.Width, pos.Y + FigureSize.Height)
            End Select
        End Function 'CalcOriginToViewPosition

        ''' <summary>
        ''' Same mapping with a given size; the getters of ClientOrigin and OriginOfBounds use it
        ''' with the size of Bounds.
        ''' </summary>
        Public Function CalcOriginToViewPosition(ByVal pos As PointF, ByVal FigureSize As SizeF) As PointF
            Select Case _OriginPosition
                Case ContentAlignment.TopLeft
                    Return pos 'Nichts tun
                Case ContentAlignment.TopCenter
                    Return New PointF(pos.X + FigureSize.Width / 2, pos.Y)
                Case ContentAlignment.TopRight
                    Return New PointF(pos.X + FigureSize.Width, pos.Y)

                Case ContentAlignment.MiddleLeft
                    Return New PointF(pos.X, pos.Y + FigureSize.Height / 2)
                Case ContentAlignment.MiddleCenter
                    Return New PointF(pos.X + FigureSize.Width / 2, pos.Y + FigureSize.Height / 2)
                Case ContentAlignment.MiddleRight
                    Return New PointF(pos.X + FigureSize.Width, pos.Y + FigureSize.Height / 2)

                Case ContentAlignment.BottomLeft
                    Return New PointF(pos.X, pos.Y + FigureSize.Height)
                Case ContentAlignment.BottomCenter
                    Return New PointF(pos.X + FigureSize.Width / 2, pos.Y + FigureSize.Height)
                Case ContentAlignment.BottomRight
                    Return New PointF(pos.X + FigureSize.Width, pos.Y + FigureSize.Height)
            End Select
        End Function 'CalcOriginToViewPosition

    End Class 'FigureItem

#End Region 'InnerTypes

End Class
