' Treats a list of child FigureItems in _Figures as one figure: geometry, visibility, read-only
' and template state are computed from the children or pushed down to them, and drawing, printing
' and rotation are forwarded to each child in list order. Bounds come from the union of child
' rectangles (getRectangle) or from R_box, and resizing through Dimensions or ClientRectangle
' rescales every child's origin and size by one width ratio and one height ratio. Hit testing
' descends into nested groups to return a leaf figure. Mouse handling turns the pointer's place on
' the group's view rectangle into a cursor, and that cursor into a ChangeFigureMode.
Imports System.Drawing.Drawing2D

Partial Public Class WPImage
    Inherits UserControl

    Partial Public Class GroupFigure
        Inherits FigureItem
        Implements FigureContainer

        ''' <summary>
        ''' Returns the union of the children's ClientRectangles, skipping empty ones. It returns
        ''' Empty when there is no list, the list is empty, or every child rectangle is empty.
        ''' </summary>
        Protected Function getRectangle() As RectangleF

            If _Figures Is Nothing Then Return RectangleF.Empty
            ' The outer loop only searches for the first non-empty rectangle. Once it finds one,
            ' the inner loop unions every later non-empty rectangle into it and the function
            ' returns, so the outer loop never runs to a second seed.
            For idx As Integer = 0 To _Figures.Count - 1
                Dim Fig As FigureItem = _Figures(idx)
                Dim Rect As RectangleF = Fig.ClientRectangle
                If Rect.IsEmpty Then
                    Continue For
                End If

                Dim result As RectangleF = Rect
                For j As Integer = idx + 1 To _Figures.Count - 1
                    Fig = _Figures(j)
                    Rect = Fig.ClientRectangle
                    If Rect.IsEmpty Then
                        Continue For
                    End If
                    result = RectangleF.Union(result, Rect)
                Next

                Return result
            Next

            Return RectangleF.Empty

        End Function

        Public Overrides Property Dimensions() As System.Drawing.SizeF
            Get
                ' The group's size is the size of R_box.
                Return R_box().Size
            End Get
            Set(ByVal value As System.Drawing.SizeF)
                ' Children are scaled about the group origin from OriginGruppo. Their offsets from
                ' that point and their sizes are multiplied by the width and height ratios, and
                ' the group Origin is then put back. For example, a current box of 100x50 set to
                ' 200x50 gives a ratio of (2,1), so a child 10,5 from the origin moves to 20,5 and
                ' its width doubles.
                If _Figures Is Nothing Then Exit Property
                Dim CurrentRect As RectangleF = R_box()
                Dim OrigOrigin As PointF = OriginGruppo()
                Dim Ratio As New SizeF(value.Width / CurrentRect.Width,
                                       value.Height / CurrentRect.Height)
                Dim Point As PointF
                ' The origin is held as a SizeF so that PointF.Subtract and + can shift child
                ' points relative to it.
                Dim NewOrigin As New SizeF(OrigOrigin.X, OrigOrigin.Y)
                For idx As Integer = 0 To _Figures.Count - 1
                    Dim Fig As FigureItem = _Figures(idx)
                    Point = PointF.Subtract(Fig.Origin, NewOrigin)
                    Point.X = Point.X * Ratio.Width
                    Point.Y = Point.Y * Ratio.Height
                    Point += NewOrigin
                    Fig.Origin = Point
                    Fig.Dimensions = New SizeF(Fig.Dimensions.Width * Ratio.Width,
                                               Fig.Dimensions.Height * Ratio.Height)
                    Fig = Nothing
                Next
                ' Restores the group origin after the children have been moved.
                Origin = OrigOrigin
            End Set
        End Property
        Public Overrides Property ClientRectangle() As System.Drawing.RectangleF
            Get
                Return getRectangle()
            End Get
            Set(ByVal value As System.Drawing.RectangleF)
                ' Maps each child origin from the current union rectangle into the new rectangle.
                ' Current (10,10,100,50) set to (0,0,200,100) gives a ratio of (2,2), so a child
                ' at (60,20) goes to (0+50*2, 0+10*2) = (100,20) and its size doubles.
                If _Figures Is Nothing Then Exit Property
                Dim CurrentRect As RectangleF = getRectangle()
                Dim CurrentSize As SizeF = CurrentRect.Size
                Dim Ratio As New SizeF(value.Width / CurrentSize.Width,
                                       value.Height / CurrentSize.Height)
                For idx As Integer = 0 To _Figures.Count - 1
                    Dim Fig As FigureItem = _Figures(idx)
                    Dim Org As PointF = Fig.Origin
                    Fig.Origin = New PointF(value.X + (Org.X - CurrentRect.X) * Ratio.Width,
                                            value.Y + (Org.Y - CurrentRect.Y) * Ratio.Height)
                    Dim Siz As SizeF = Fig.Dimensions
                    Fig.Dimensions = New SizeF(Siz.Width * Ratio.Width, Siz.Height * Ratio.Height)
                    Fig = Nothing
                Next

            End Set
        End Property
        Public Overrides Property OriginPosition() As ContentAlignment
            Get
                Return MyBase.OriginPosition
            End Get
            Set(ByVal value As ContentAlignment)
                ' The base value is stored first, then the same alignment is copied to each child.
                MyBase.OriginPosition = value
                If _Figures Is Nothing Then Exit Property
                For idx As Integer = 0 To _Figures.Count - 1
                    _Figures(idx).OriginPosition = value
                Next
            End Set
        End Property

        Public Overridable ReadOnly Property Figures() As List(Of FigureItem) Implements FigureContainer.Figures
            Get
                Return _Figures
            End Get
        End Property
        Public Overrides Function ContainsPoint(ByVal MousePosition As Point) As Boolean
            ' The group hit-tests against its own Bounds, not against the individual children.
            Return Me.Bounds.Contains(MousePosition)
        End Function
        ''' <summary>
        ''' Depth-first search in list order that returns the first leaf containing the point. Null
        ''' entries are skipped, and a nested group is searched instead of being tested as a whole.
        ''' It returns Nothing when no leaf matches.
        ''' </summary>
        Overridable Function GetChildAtPoint(ByVal MousePosition As Point) As FigureItem
            For Each Fig As FigureItem In _Figures
                If Fig Is Nothing Then Continue For
                If TypeOf Fig Is GroupFigure Then
                    Fig = DirectCast(Fig, GroupFigure).GetChildAtPoint(MousePosition)
                    If Fig Is Nothing Then Continue For
                    Return Fig
                Else
                    If Fig.ContainsPoint(MousePosition) Then Return Fig
                End If

            Next
            Return Nothing
        End Function
        Public Overrides Property [ReadOnly]() As Boolean
            Get
                ' The group counts as read-only only when every child is read-only or hidden; one
                ' visible, editable child makes it editable. An empty list yields True, while a
                ' missing list yields False.
                If _Figures Is Nothing Then Return False
                For idx As Integer = 0 To _Figures.Count - 1
                    Dim Fig As FigureItem = _Figures(idx)
                    If Fig.ReadOnly OrElse Not Fig.Visible Then Continue For
                    Return False
                Next

                Return True

            End Get
            Set(ByVal value As Boolean)
                If _Figures Is Nothing Then Exit Property
                For idx As Integer = 0 To _Figures.Count - 1
                    Dim Fig As FigureItem = _Figures(idx)
                    ' Setting the flag writes the same value to every child, including hidden
                    ' ones.
                    Fig.ReadOnly = value
                    Fig = Nothing
                Next

            End Set
        End Property

        Public Overrides Property Visible() As Boolean
            Get
                ' The group is visible when at least one child is visible. An empty or missing
                ' list reads as hidden.
                If _Figures Is Nothing Then Return False
                For idx As Integer = 0 To _Figures.Count - 1
                    If _Figures(idx).Visible Then Return True ''false 가 아니라면 무조건
                Next
                Return False
            End Get
            Set(ByVal value As Boolean)
                If _Figures Is Nothing Then Exit Property
                ' Setting Visible overwrites each child's flag, so earlier per-child visibility is
                ' lost.
                For idx As Integer = 0 To _Figures.Count - 1
                    Dim Fig As FigureItem = _Figures(idx)
                    Fig.Visible = value
                    Fig = Nothing
                Next

            End Set
        End Property

        Public Overrides Sub DrawAutoSelectFigure(ByVal WP As WPImage, ByVal g As System.Drawing.Graphics, ByVal SelectBrush As Brush, ByVal SelectPenWidth As Integer)
            ' A group with no visible children draws nothing. A selected group draws one selection
            ' for the whole group; otherwise each visible child draws its own auto-select state.
            If Not Visible Then Exit Sub
            If _Selected Then
                DrawSelectedFigure(WP, g, SelectBrush, SelectPenWidth)
                Exit Sub
            End If

            For idx As Integer = 0 To _Figures.Count - 1
                Dim Fig As FigureItem = _Figures(idx)

                If Not Fig.Visible Then Continue For
                Fig.DrawAutoSelectFigure(WP, g, SelectBrush, SelectPenWidth)
                Fig = Nothing
            Next

        End Sub

        Public Overrides Sub PrintFigure(ByVal Page As System.Drawing.Printing.PageSettings, ByVal g As System.Drawing.Graphics)
            Dim Fig As PictureFigure
            ' Unless PrintByEmptyElement is set, a PictureFigure primary item with neither an
            ' ImageFile nor an Image in memory suppresses printing of the entire group, not only
            ' of that picture.
            If Not PrintByEmptyElement AndAlso TypeOf PrimaryFigureItem Is PictureFigure Then
                Fig = PrimaryFigureItem
                If String.IsNullOrEmpty(Fig.ImageFile) Then
                    If Fig.Image Is Nothing Then Exit Sub
                End If
                Fig = Nothing
            End If

            ' Children print in list order, with no visibility check here.
            For idx As Integer = 0 To _Figures.Count - 1
                _Figures(idx).PrintFigure(Page, g)
            Next
        End Sub
        Public Overrides Sub DrawFigure(ByVal WP As WPImage, ByVal g As System.Drawing.Graphics)
            ' Children draw in list order, so later entries are painted over earlier ones.
            For idx As Integer = 0 To _Figures.Count - 1
                _Figures(idx).DrawFigure(WP, g)
            Next
        End Sub

        Public Overrides Sub DrawSelectedFigure(ByVal WP As WPImage, ByVal g As System.Drawing.Graphics, ByVal SelectBrush As System.Drawing.Brush, ByVal SelectPenWidth As Integer)

            ' Each visible child draws its own selection first. The group outline, in view
            ' coordinates from WP.RectangleToView of the ceiling of R_box, is drawn after them so
            ' it lies on top.
            For idx As Integer = 0 To _Figures.Count - 1
                Dim Fig As FigureItem = _Figures(idx)
                If Not Fig.Visible Then Continue For
                Fig.DrawSelectedFigure(WP, g, SelectBrush, SelectPenWidth)
                Fig = Nothing
            Next
            Select Case True
                ' The outline pen follows the caller's brush type: solid becomes solid red, and a
                ' hatch keeps its HatchStyle in red on white.
                Case TypeOf SelectBrush Is SolidBrush
                    Using br As New SolidBrush(Color.Red), sp As New Pen(br, SelectPenWidth)
                        g.DrawRectangle(sp, WP.RectangleToView(Rectangle.Ceiling(R_box())))
                    End Using
                Case TypeOf SelectBrush Is HatchBrush
                    With DirectCast(SelectBrush, HatchBrush)
                        Using br As New HatchBrush(.HatchStyle, Color.Red, Color.White), sp As New Pen(br, SelectPenWidth)
                            g.DrawRectangle(sp, WP.RectangleToView(Rectangle.Ceiling(R_box())))
                        End Using
                    End With
                Case Else
                    ' Any other brush type is cloned, so the Using block disposes only the copy
                    ' and leaves the caller's SelectBrush usable.
                    Using br As Brush = DirectCast(SelectBrush.Clone, Brush), sp As New Pen(br, SelectPenWidth)
                        g.DrawRectangle(sp, WP.RectangleToView(Rectangle.Ceiling(R_box())))
                    End Using
            End Select

        End Sub

        Public Overrides Sub Rotate(ByVal Size As System.Drawing.SizeF, ByVal Degree As Integer)
            ' Every child rotates with the same size and angle; the group holds no rotation of its
            ' own.
            For idx As Integer = 0 To _Figures.Count - 1
                _Figures(idx).Rotate(Size, Degree)
            Next
        End Sub

        Public Overrides ReadOnly Property CanScaleWork() As Boolean
            Get
                ' Groups always report that scale work is unavailable.
                Return False
            End Get
        End Property

        Public Overrides Property IsTemplate() As Boolean
            Get
                ' True if any child is a template, which lets FindTemplates decide which nested
                ' groups to enter. The setter ignores its value, so template state can only change
                ' through the children.
                If _Figures Is Nothing Then Return False
                For idx As Integer = 0 To _Figures.Count - 1
                    If _Figures(idx).IsTemplate Then Return True ''false가 아닌 경우는 무조건 
                Next
                Return False
            End Get
            Set(ByVal value As Boolean)
                '' Do nothing
            End Set
        End Property

        ''' <summary>
        ''' Collects template leaves recursively and flattens nested groups into one array in list
        ''' order. Groups enter the search only when some descendant is a template, because a
        ''' group's IsTemplate is true only then.
        ''' </summary>
        Public Overridable Function FindTemplates() As FigureItem()
            Dim Result As New List(Of FigureItem)
            For idx As Integer = 0 To _Figures.Count - 1
                If Not _Figures(idx).IsTemplate Then Continue For
                Dim fg As GroupFigure
                Dim Fig As FigureItem = _Figures(idx)
                fg = TryCast(Fig, GroupFigure)
                If fg Is Nothing Then
                    Result.Add(_Figures(idx))
                Else
                    Result.AddRange(fg.FindTemplates)
                    fg = Nothing
                End If

            Next
            Return Result.ToArray()
        End Function

        Public Overrides Function WorkMouseMove(ByVal offset As System.Drawing.Size, ByVal WP As WPImage) As Boolean
            ' Drag moves only shift Origin by the offset. With no Return statement, the function
            ' yields the Boolean default, False.
            Me.Origin += offset
        End Function

        Public Overrides Function WorkMouseCursor(ByVal MousePosition As System.Drawing.Point, ByVal FigureViewRect As System.Drawing.Rectangle, ByVal e As System.Windows.Forms.MouseEventArgs) As System.Windows.Forms.Cursor
            ' Inside the view rectangle the pointer always gets a cursor from here; only positions
            ' outside it fall through to the base class. Corners are tested before edges, so a
            ' point near both a corner and an edge gets the diagonal cursor.
            Select Case True
                Case FigureViewRect.Contains(MousePosition)
                    ' Half of MouseSensitivity, by right shift, is the tolerance on each side of
                    ' an edge. With a sensitivity of 6, Wid is 3, so on a rectangle with Left 100
                    ' and Bottom 200 the point (101,198) hits the bottom-left corner and gets
                    ' SizeNESW when CanResize.
                    Dim Wid As Integer = FigureItem.MouseSensitivity >> 1
                    Select Case True
                        Case Math.Abs(MousePosition.X - FigureViewRect.Left) < Wid AndAlso
                            Math.Abs(MousePosition.Y - FigureViewRect.Bottom) < Wid
                            If CanResize Then
                                Return Cursors.SizeNESW
                            End If
                            Return Cursors.SizeAll
                        Case Math.Abs(MousePosition.X - FigureViewRect.Left) < Wid AndAlso
                            Math.Abs(MousePosition.Y - FigureViewRect.Top) < Wid
                            If CanResize Then
                                Return Cursors.SizeNWSE
                            End If
                            Return Cursors.SizeAll
                        Case Math.Abs(MousePosition.X - FigureViewRect.Right) < Wid AndAlso
                            Math.Abs(MousePosition.Y - FigureViewRect.Top) < Wid
                            If CanResize Then
                                Return Cursors.SizeNESW
                            End If
                            Return Cursors.SizeAll
                        Case Math.Abs(MousePosition.X - FigureViewRect.Right) < Wid AndAlso
                             Math.Abs(MousePosition.Y - FigureViewRect.Bottom) < Wid
                            If CanResize Then
                                Return Cursors.SizeNWSE
                            End If
                            Return Cursors.SizeAll
                        Case Math.Abs(MousePosition.X - FigureViewRect.X) < Wid
                            If CanResize Then
                                Return Cursors.SizeWE
                            End If
                            Return Cursors.SizeAll
                        Case Math.Abs(MousePosition.X - FigureViewRect.Right) < Wid
                            If CanResize Then
                                Return Cursors.SizeWE
                            Else
                                Return Cursors.SizeAll
                            End If
                        Case Math.Abs(MousePosition.Y - FigureViewRect.Y) < Wid
                            Select Case True
                                ' Me is always a GroupFigure here, so this is the same CanResize
                                ' test that the other edges use.
                                Case TypeOf Me Is GroupFigure
                                    If DirectCast(Me, GroupFigure).CanResize Then
                                        Return Cursors.SizeNS
                                    End If
                            End Select
                            Return Cursors.SizeAll
                        Case Math.Abs(MousePosition.Y - FigureViewRect.Bottom) < Wid
                            If CanResize Then
                                Return Cursors.SizeNS
                            End If
                            Return Cursors.SizeAll
                        Case Else
                            Return Cursors.SizeAll
                    End Select
            End Select

            Return MyBase.WorkMouseCursor(MousePosition, FigureViewRect, e)
        End Function

        Public Overrides Function WorkMouseDown(ByVal Cursor As System.Windows.Forms.Cursor, ByVal CurrentMode As ChangeFigureMode) As ChangeFigureMode
            ' Only while no change is active does the cursor chosen in WorkMouseCursor pick the
            ' mode: move, vertical, horizontal or diagonal resize. Any other mode or cursor goes
            ' to the base class.
            Select Case CurrentMode
                Case ChangeFigureMode.None
                    Select Case Cursor
                        Case Cursors.SizeAll
                            Return ChangeFigureMode.Move
                        Case Cursors.SizeNS
                            Return ChangeFigureMode.ResizeVertical
                        Case Cursors.SizeWE
                            Return ChangeFigureMode.ResizeHorizontal
                        Case Cursors.SizeNESW,
                            Cursors.SizeNWSE
                            Return ChangeFigureMode.Resize
                    End Select
            End Select
            Return MyBase.WorkMouseDown(Cursor, CurrentMode)
        End Function

    End Class

End Class
