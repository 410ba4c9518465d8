' Computes the on-screen rectangle of a rotated text figure and keeps its angle, transparency and
' copies consistent. The text first turns by a quarter-turn step (_Degrees) and then by a free
' angle (_Angle). Bounds uses one of two paths. When both stored dimensions are set, it rotates
' that box directly. When a dimension is zero, the measured string size fills it in, and the
' anchor point is derived from the alignment after RotateAlignment turns it into view orientation.
' Clone and ClearMemory serve FigureItem and FigureTextClient, with ClearMemory passing through to
' the text server.
Imports System.Drawing.Drawing2D

Partial Public Class WPImage
    Inherits UserControl

    Partial Class TextFigure
        Inherits FigureItem
        Implements FigureTextClient

        ''' <summary>
        ''' Turns an alignment anchor by the current quarter-turn so it names the same side of the
        ''' text as seen on screen. For example, at 90 degrees MiddleRight becomes TopCenter.
        ''' </summary>
        Private Function RotateAlignment(ByVal alignment As ContentAlignment) As ContentAlignment
            Select Case _Degrees
                ' A 90-degree step moves each anchor one quarter counterclockwise: right goes to
                ' top, top to left, left to bottom and bottom to right, and the corners follow the
                ' same way.
                Case 90
                    Select Case alignment
                        Case ContentAlignment.MiddleRight
                            Return ContentAlignment.TopCenter
                        Case ContentAlignment.TopCenter
                            Return ContentAlignment.MiddleLeft
                        Case ContentAlignment.MiddleLeft
                            Return ContentAlignment.BottomCenter
                        Case ContentAlignment.BottomCenter
                            Return ContentAlignment.MiddleRight
                        Case ContentAlignment.TopRight
                            Return ContentAlignment.TopLeft
                        Case ContentAlignment.TopLeft
                            Return ContentAlignment.BottomLeft
                        Case ContentAlignment.BottomLeft
                            Return ContentAlignment.BottomRight
                        Case ContentAlignment.BottomRight
                            Return ContentAlignment.TopRight
                    End Select
                ' At 180 degrees each anchor swaps with the one opposite it through the center,
                ' such as TopLeft with BottomRight.
                Case 180
                    Select Case alignment
                        Case ContentAlignment.MiddleRight
                            Return ContentAlignment.MiddleLeft
                        Case ContentAlignment.TopCenter
                            Return ContentAlignment.BottomCenter
                        Case ContentAlignment.MiddleLeft
                            Return ContentAlignment.MiddleRight
                        Case ContentAlignment.BottomCenter
                            Return ContentAlignment.TopCenter
                        Case ContentAlignment.TopRight
                            Return ContentAlignment.BottomLeft
                        Case ContentAlignment.TopLeft
                            Return ContentAlignment.BottomRight
                        Case ContentAlignment.BottomLeft
                            Return ContentAlignment.TopRight
                        Case ContentAlignment.BottomRight
                            Return ContentAlignment.TopLeft
                    End Select
                ' This is the inverse of the 90-degree table, so turning 90 and then 270 restores
                ' the anchor; for example MiddleRight goes to TopCenter and back to MiddleRight.
                Case 270
                    Select Case alignment
                        Case ContentAlignment.MiddleRight
                            Return ContentAlignment.BottomCenter
                        Case ContentAlignment.TopCenter
                            Return ContentAlignment.MiddleRight
                        Case ContentAlignment.MiddleLeft
                            Return ContentAlignment.TopCenter
                        Case ContentAlignment.BottomCenter
                            Return ContentAlignment.MiddleLeft
                        Case ContentAlignment.TopRight
                            Return ContentAlignment.BottomRight
                        Case ContentAlignment.TopLeft
                            Return ContentAlignment.TopRight
                        Case ContentAlignment.BottomLeft
                            Return ContentAlignment.TopLeft
                        Case ContentAlignment.BottomRight
                            Return ContentAlignment.BottomLeft
                    End Select
            End Select
            ' Reached for any _Degrees other than 90, 180 or 270, and for MiddleCenter at any
            ' step, since no table lists that value.
            Return alignment
        End Function

        ''' <summary>
        ''' The getter returns the box of the text after both rotations. The setter stores a new
        ''' origin and size only while the free angle is zero.
        ''' </summary>
        Public Overrides Property Bounds As RectangleF
            Get
                ' Fixed-size path: both dimensions are known, so no measuring or alignment
                ' handling is needed.
                If _Dimensions.Width <> 0 AndAlso _Dimensions.Height <> 0 Then
                    Dim fullRect As RectangleF = New RectangleF(_Origin, _Dimensions)
                    ' The stored box is pivoted on _Origin by minus the quarter-turn step, giving
                    ' the rectangle the text occupies in view orientation.
                    Dim unrotatedRect As RectangleF = TransformHelper.BoundsOfRotatedRectangle(_Origin, fullRect, -_Degrees)
                    ' The free-angle rotation pivots on the middle of that rectangle, not on its
                    ' corner.
                    Dim rectCenter As PointF = CalcOriginToViewPosition(unrotatedRect.Location, unrotatedRect.Size, ContentAlignment.MiddleCenter)
                    Return TransformHelper.BoundsOfRotatedRectangle(rectCenter, unrotatedRect, _Angle)
                End If

                ' Auto-size path: a zero dimension means the text takes its measured extent on
                ' that axis. For example, _Dimensions 0x0 with a measured size of 100x20 gives a
                ' textSize of 100x20.
                Dim textSize As SizeF = _Dimensions
                If textSize.Width = 0 Then
                    textSize.Width = Me._MeasureStringSize.Width
                End If
                If textSize.Height = 0 Then
                    textSize.Height = Me._MeasureStringSize.Height
                End If

                ' Measured and stored sizes lie along the text, so a sideways step swaps them into
                ' screen axes. The 100x20 example becomes 20x100 at 90 or 270 degrees.
                Select Case Me._Degrees
                    Case 90, 270
                        textSize = New SizeF(textSize.Height, textSize.Width)
                End Select
                Dim alignment As ContentAlignment = Me._Alignment
                ' With a fixed width and automatic height, only the vertical part of the alignment
                ' is kept, so any horizontal choice falls back to the Left variant of its row.
                If _Dimensions.Width > 0 Then
                    If Me._Dimensions.Height = 0 Then
                        Select Case alignment
                            Case ContentAlignment.TopCenter, ContentAlignment.TopRight
                                alignment = ContentAlignment.TopLeft
                            Case ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight
                                alignment = ContentAlignment.MiddleLeft
                            Case ContentAlignment.BottomCenter, ContentAlignment.BottomRight
                                alignment = ContentAlignment.BottomLeft
                        End Select
                    End If
                End If

                ' The rotated alignment is used because textSize is already in screen axes.
                Dim position As PointF = CalcViewPositionToOrigin(_Origin, textSize, RotateAlignment(alignment))
                ' With automatic width, the extra height at 90 degrees and the extra width at 180
                ' degrees are removed again when the rectangle is shifted by its own height or
                ' width below, so the net anchor stays where CalcViewPositionToOrigin put it.
                If Me._Dimensions.Width = 0 Then
                    Select Case Me._Degrees
                        Case 90
                            position.Y += textSize.Height
                        Case 180
                            If Me._Dimensions.Height = 0 Then
                                position.X += textSize.Width
                            End If
                    End Select
                Else
                    ' A fixed width pins the axis the text runs along to the origin: X for 0 and
                    ' 180 degrees, Y for 90 and 270.
                    If (Me._Degrees Mod 180) = 0 Then
                        position.X = Me._Origin.X
                    Else
                        position.Y = Me._Origin.Y
                    End If
                End If

                ' A fixed height likewise pins the cross axis to the origin, and then only
                ' automatic widths still need an alignment offset.
                If Me._Dimensions.Height > 0 Then
                    If (Me._Degrees Mod 180) = 0 Then
                        position.Y = Me._Origin.Y
                        If Me._Dimensions.Width = 0 AndAlso Me._Degrees = 180 Then
                            ' Upside-down text grows upward from the origin. Top alignment moves
                            ' up a full height, bottom does not move, and any middle row moves up
                            ' half the height. The added width is taken back by the later
                            ' 180-degree shift.
                            Select Case alignment
                                Case ContentAlignment.TopCenter, ContentAlignment.TopLeft, ContentAlignment.TopRight
                                    position.Y -= textSize.Height
                                Case ContentAlignment.BottomCenter, ContentAlignment.BottomLeft, ContentAlignment.BottomRight
                                Case Else
                                    position.Y -= textSize.Height / 2
                            End Select
                            position.X += textSize.Width
                        End If
                    Else
                        ' For sideways text the height lies along X, and textSize.Width holds that
                        ' text height here.
                        position.X = Me._Origin.X
                        If Me._Dimensions.Width = 0 Then
                            Select Case Me._Degrees
                                Case 90
                                    ' At 90 degrees, middle alignments move left by half the text
                                    ' height and bottom alignments by all of it.
                                    Select Case alignment
                                        Case ContentAlignment.MiddleCenter, ContentAlignment.MiddleLeft, ContentAlignment.MiddleRight
                                            position.X -= textSize.Width / 2
                                        Case ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight
                                            position.X -= textSize.Width
                                    End Select
                                Case 270
                                    ' At 270 degrees the sides are mirrored, so top alignments
                                    ' take the full offset instead of bottom ones.
                                    Select Case alignment
                                        Case ContentAlignment.MiddleCenter, ContentAlignment.MiddleLeft, ContentAlignment.MiddleRight
                                            position.X -= textSize.Width / 2
                                        Case ContentAlignment.TopLeft, ContentAlignment.TopCenter, ContentAlignment.TopRight
                                            position.X -= textSize.Width
                                    End Select
                            End Select
                        End If
                    End If
                End If

                ' The position is treated as the rotated text's start corner. For 90 degrees the
                ' rectangle grows upward from it, and for 180 degrees leftward, so it is moved
                ' back by its height or width.
                Dim rect As RectangleF = New RectangleF(position, textSize)
                Select Case Me._Degrees
                    Case 90
                        rect.Y -= rect.Height
                    Case 180
                        rect.X -= rect.Width
                    Case 270
                End Select
                ' The pivot for the free angle defaults to the rectangle's middle. On each
                ' automatic axis it uses the rotated alignment anchor instead, so text stays fixed
                ' at its anchor as the angle changes.
                Dim viewPosition As PointF = CalcOriginToViewPosition(rect.Location, rect.Size, Me.RotateAlignment(alignment))
                Dim center As PointF = New PointF(rect.X + rect.Width / 2, rect.Y + rect.Height / 2)
                If _Dimensions.Width = 0 Then center.X = viewPosition.X
                If _Dimensions.Height = 0 Then
                    center.Y = viewPosition.Y
                    ' With a fixed width and automatic height on a sideways step, the pivot moves
                    ' half the fixed width along Y. Its X follows the collapsed Left alignment:
                    ' one edge, the middle or the other edge, mirrored between 90 and 270 degrees.
                    If _Dimensions.Width > 0 Then
                        Select Case Me._Degrees
                            Case 90
                                center.Y = center.Y - Me._Dimensions.Width / 2
                                Select Case alignment
                                    Case ContentAlignment.TopLeft
                                        center.X = rect.X
                                    Case ContentAlignment.MiddleLeft
                                        center.X = rect.X + rect.Width / 2
                                    Case ContentAlignment.BottomLeft
                                        center.X = rect.X + rect.Width
                                End Select
                            Case 270
                                center.Y = center.Y + Me._Dimensions.Width / 2
                                Select Case alignment
                                    Case ContentAlignment.TopLeft
                                        center.X = rect.X + rect.Width
                                    Case ContentAlignment.MiddleLeft
                                        center.X = rect.X + rect.Width / 2
                                    Case ContentAlignment.BottomLeft
                                        center.X = rect.X
                                End Select
                        End Select
                    End If
                End If
                ' Turns the chosen rectangle by the free angle around the pivot.
                Return TransformHelper.BoundsOfRotatedRectangle(center, rect, Me._Angle)
            End Get
            Set(value As RectangleF)
                ' While a free angle is set, assignments are ignored. Otherwise a sideways size is
                ' swapped back into text orientation, so 20x100 at 90 degrees is stored as 100x20.
                If Me._Angle = 0 Then
                    Me._Origin = value.Location
                    Select Case Me._Degrees
                        Case 90, 270
                            Dim swappedSize As SizeF
                            swappedSize = New SizeF(value.Height, value.Width)
                            value.Size = swappedSize
                    End Select
                    Me._Dimensions = value.Size
                End If
            End Set
        End Property

        Public Overridable Property Angle As Single
            Get
                Return _Angle
            End Get
            Set(value As Single)
                ' Folds the angle into 0 to 360 inclusive. For example, -30 becomes 330 and 725
                ' becomes 5, while 360 itself is left as 360.
                Do While value < 0
                    value += 360
                Loop
                Do While value > 360
                    value -= 360
                Loop
                Me._Angle = value
            End Set
        End Property

        Public Overridable Property Transparency As Integer
            Get
                Return _Transparency
            End Get
            Set(value As Integer)
                ' The value is clamped to 0 through 255, so 300 is stored as 255, and it becomes
                ' the alpha channel of the text color.
                If value < 0 Then value = 0
                If value > 255 Then value = 255
                Me._Transparency = value
                Me._TextColor = Color.FromArgb(Me._Transparency, _TextColor)
            End Set
        End Property

        ''' <summary>
        ''' BaseClone copies the shared FigureItem state first. Then each text setting, the cached
        ''' measured size and both rotation values are copied, so the copy reports the same Bounds
        ''' without measuring again.
        ''' </summary>
        Public Overrides Function Clone() As FigureItem
            Dim copy As TextFigure = New TextFigure
            BaseClone(copy)
            With copy
                ._Text = Me._Text
                ._Alignment = Me._Alignment
                ._Degrees = Me._Degrees
                ._FontFamilyName = Me._FontFamilyName
                ._FontStyle = Me._FontStyle
                ._FontSize = Me._FontSize
                ._TextServer = Me._TextServer
                ._TextColor = Me._TextColor
                ._RelativeTextSize = Me._RelativeTextSize
                ._TextColor = Me._TextColor
                ._MeasureStringSize = Me._MeasureStringSize
                ._Angle = Me._Angle
                ._Transparency = Me._Transparency
            End With
            Return copy
        End Function

        ''' <summary>
        ''' Does nothing when no text server is attached. Otherwise the request is passed to that
        ''' server.
        ''' </summary>
        Public Overrides Sub ClearMemory() Implements FigureTextClient.ClearMemory
            Dim server As FigureTextServer = Me.TextServer
            If server Is Nothing Then Exit Sub
            Me.TextServer.ClearMemory()
        End Sub

    End Class

End Class
