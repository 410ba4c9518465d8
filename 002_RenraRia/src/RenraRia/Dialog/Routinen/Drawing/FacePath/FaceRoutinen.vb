' Builds the GraphicsPath outlines that dialog controls are drawn with. The outline depends on the
' global skin style: under Windows8 it is a plain rectangle, and any other style gets a rectangle
' with each corner clipped by one pixel. CalculateArrow also picks a drop-down arrow shape by the
' same style and reports its bounds through a ByRef argument.
Imports System.Drawing.Drawing2D

Namespace RenraRia.Dialog.Routinen.Drawing.FacePath

Public Module FaceRoutinen
	''' <summary>
	''' Berechnet den Pfad um ein Rechteck ohne gerundete Ecken.
	''' </summary>
	''' <type>Function</type>
	Public Function CalculateWin8FacePath(ByVal ClientBound As Rectangle) As GraphicsPath
		Dim Pfad As GraphicsPath = New GraphicsPath

		' Width and height are reduced by one so that a one-pixel pen drawing the outline stays
		' inside the client bounds. For example, bounds (0,0,100,20) give a rectangle whose right
		' edge is at x=99 and bottom edge at y=19.
		Pfad.AddRectangle(New Rectangle(ClientBound.X, ClientBound.Y, ClientBound.Width - 1, ClientBound.Height - 1))

		Return Pfad
	End Function

	Public Function CalculateStandardFacePath(ByVal ClientBound As Rectangle) As GraphicsPath
		Select Case RenraRia.Skin.Skin.SkinStyle
			Case RenraRia.Skin.Skin.SkinStyleMember.Windows8
				Return CalculateWin8FacePath(ClientBound)
			Case Else
				Return CalculateOldStandardFacePath(ClientBound)
		End Select
	End Function

	Public Function CalculateOldStandardFacePath(ByVal ClientBound As Rectangle) As GraphicsPath
		Const gOffset As Integer = 1
		' New Point(11) allocates twelve points, one per corner vertex, and PointType1 is sized to
		' the same upper bound.
		Dim Point1 As Point() = New Point(11) {}
		Dim PointType1 As Byte() = New Byte(Point1.GetUpperBound(0)) {}

		' Oben links
		Point1(0).X = ClientBound.X + gOffset
		' For bounds (0,0,100,20) the points trace (1,0), (98,0), (98,1), (99,1), (99,18),
		' (98,18), (98,19), (1,19), (1,18), (0,18), (0,1), (1,1), so each corner is cut by one
		' diagonal pixel step.
		Point1(0).Y = ClientBound.Y
		' Oben Rechts
		Point1(1).X = ClientBound.Right - 2
		Point1(1).Y = Point1(0).Y
		' Oben rechts abgeschrägter Punkt
		Point1(2).X = Point1(1).X
		Point1(2).Y = Point1(1).Y + 1
		' Rechts oben
		Point1(3).X = Point1(2).X + 1
		Point1(3).Y = Point1(2).Y
		' Rechts unten
		Point1(4).X = Point1(3).X
		Point1(4).Y = ClientBound.Bottom - 2
		' Unten rechts
		Point1(5).X = Point1(1).X
		Point1(5).Y = Point1(4).Y
		' Unten rechts abgeschrägter Punkt
		Point1(6).X = Point1(5).X
		Point1(6).Y = Point1(5).Y + 1
		'  Unten links abgeschrägter Punkt
		Point1(7).X = Point1(0).X
		Point1(7).Y = Point1(6).Y
		' Unten links
		Point1(8).X = Point1(7).X
		Point1(8).Y = Point1(4).Y
		' Links unten
		Point1(9).X = Point1(0).X - 1
		Point1(9).Y = Point1(8).Y
		' Links oben
		Point1(10).X = Point1(9).X
		Point1(10).Y = Point1(3).Y
		' Links oben abgeschrägter Punkt
		Point1(11).X = Point1(8).X
		Point1(11).Y = Point1(2).Y
		' Alle in diesem Pfad sind Linien, die aneinander gehängt werden
		For I As Integer = 0 To PointType1.GetUpperBound(0)
			' &H1 is the value of PathPointType.Line.
			PointType1(I) = &H1
		Next

		Return New GraphicsPath(Point1, PointType1)
	End Function

	Public Function CalculateArrow(Optional ByRef Boundary As Rectangle = Nothing) As GraphicsPath
		Dim Arrow As GraphicsPath = New GraphicsPath
		With Arrow
			Select Case RenraRia.Skin.Skin.SkinStyle
				Case RenraRia.Skin.Skin.SkinStyleMember.Windows8
					' AddLine joins each segment to the end of the previous one while the figure
					' is open, so the gap from (4,7) to (3,7) is also drawn, giving a closed
					' chevron outline.
					.AddLine(Point.Empty, New Point(0, 3))
					.AddLine(New Point(0, 3), New Point(4, 7))
					.AddLine(New Point(3, 7), New Point(7, 3))
					.AddLine(New Point(7, 3), New Point(7, 0))
					.AddLine(New Point(7, 0), New Point(3, 4))
					.AddLine(New Point(3, 4), New Point(0, 0))
					.CloseFigure()
					' GetBounds returns floating-point bounds, and Truncate turns them into the
					' caller's Rectangle, here (0,0,7,7).
					Boundary = Rectangle.Truncate(.GetBounds)
				Case Else
					' This style draws an open V from two strokes whose truncated bounds come out
					' as (0,0,7,4).
					.AddLine(Point.Empty, New Point(4, 4))
					.AddLine(New Point(3, 4), New Point(7, 0))
					.CloseFigure()
					Boundary = Rectangle.Truncate(.GetBounds)
			End Select
		End With
		Return Arrow
	End Function
End Module
End Namespace
