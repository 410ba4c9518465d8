' Builds GraphicsPath outlines for control faces and for the drop-down arrow, choosing the shape
' from the shared SkinStyle at call time. CalculateStandardFacePath sends Windows8 to a plain
' rectangle and every other style to a rectangle with each corner notched by one pixel.
' CalculateArrow builds the arrow at the origin and hands its size back through Bounds.
Imports System.Drawing.Drawing2D
Imports RenraRia.Skin.Skin

Namespace RenraRia.Dialog.Routinen.Drawing.FacePath
    <System.Diagnostics.DebuggerStepThrough>
    Public Module FaceRoutinen

        Public Function CalculateWin8FacePath(rc As Rectangle) As GraphicsPath
            Dim GraphicsPath As New GraphicsPath
            With GraphicsPath
                ' Width and height shrink by one so that a path drawn with a one-pixel pen stays
                ' inside rc: for rc (0,0,10,10) the outline runs from 0 to 9.
                .AddRectangle(New Rectangle(rc.X, rc.Y, rc.Width - 1, rc.Height - 1))
            End With
            Return GraphicsPath
        End Function
        Public Function CalculateStandardFacePath(rc As Rectangle) As GraphicsPath
            Select Case SkinStyle
                Case SkinStyleMember.Windows8
                    Return CalculateWin8FacePath(rc)
                Case Else
                    Return CalculateOldStandardFacePath(rc)
            End Select
        End Function
        Public Function CalculateOldStandardFacePath(rc As Rectangle) As GraphicsPath
            ' Twelve points trace the edge clockwise, stepping one pixel inward at each corner,
            ' and every point is tagged Line. For rc (0,0,10,8) they are
            ' (1,0),(8,0),(8,1),(9,1),(9,6),(8,6),(8,7),(1,7),(1,6),(0,6),(0,1),(1,1), so the
            ' outline stays within Right-1 and Bottom-1.
            Dim Points(11) As Point
            Points(0).X = rc.X + 1
            Points(0).Y = rc.Y
            Points(1).X = rc.Right - 2
            Points(1).Y = Points(0).Y
            Points(2).X = Points(1).X
            Points(2).Y = Points(1).Y + 1
            Points(3).X = Points(2).X + 1
            Points(3).Y = Points(2).Y
            Points(4).X = Points(3).X
            Points(4).Y = rc.Bottom - 2
            Points(5).X = Points(1).X
            Points(5).Y = Points(4).Y
            Points(6).X = Points(5).X
            Points(6).Y = Points(5).Y + 1
            Points(7).X = Points(0).X
            Points(7).Y = Points(6).Y
            Points(8).X = Points(7).X
            Points(8).Y = Points(4).Y
            Points(9).X = Points(0).X - 1
            Points(9).Y = Points(8).Y
            Points(10).X = Points(9).X
            Points(10).Y = Points(3).Y
            Points(11).X = Points(8).X
            Points(11).Y = Points(2).Y
            Dim types(Points.GetUpperBound(0)) As Byte
            For i As Integer = 0 To types.GetUpperBound(0)
                types(i) = PathPointType.Line
            Next
            Return New GraphicsPath(Points, types)
        End Function
        '***************************************************************************
        'Routine:   CalculateArrow
        '-------
        '<Summary>
        'Calculate the arrow path
        '</Summary>
        '***************************************************************************
        Public Function CalculateArrow(<Runtime.InteropServices.Optional()> ByRef Bounds As Rectangle) As GraphicsPath
            Dim GraphicsPath As New GraphicsPath
            With GraphicsPath
                Select Case SkinStyle
                    Case SkinStyleMember.Windows8
                        ' This builds a thick chevron. The outer edge runs from (0,0) down to
                        ' (4,7), AddLine joins (4,7) to (3,7) by itself, and the inner edge
                        ' returns through (3,4), so Bounds becomes (0,0,7,7).
                        .AddLine(Point.Empty, New Point(0, 3))
                        .AddLine(New Point(0, 3), New Point(4, 7))
                        .AddLine(New Point(3, 7), New Point(7, 3))
                        .AddLine(New Point(7, 3), New Point(7, 0))
                        .AddLine(New Point(7, 0), New Point(3, 4))
                        .AddLine(New Point(3, 4), New Point(0, 0))
                        .CloseFigure()
                        Bounds = Rectangle.Truncate(.GetBounds())
                    Case Else
                        ' This builds a downward triangle with a one-pixel flat tip through
                        ' (0,0),(4,4),(3,4),(7,0), closed back to the origin, so Bounds becomes
                        ' (0,0,7,4).
                        .AddLine(Point.Empty, New Point(4, 4))
                        .AddLine(New Point(3, 4), New Point(7, 0))
                        .CloseFigure()
                        Bounds = Rectangle.Truncate(.GetBounds())
                End Select
            End With
            Return GraphicsPath
        End Function

    End Module
End Namespace
