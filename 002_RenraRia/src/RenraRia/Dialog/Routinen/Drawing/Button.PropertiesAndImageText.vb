' Builds and paints the outline of a skinned push button and lays out an image and text inside it.
' ButtonProperties keeps colors, flags and layout options, and each CalculateBorder call rebuilds
' the GraphicsPath and Region objects for the chosen button style. Paint and PaintFrame call
' CalculateBorder first and then draw with those paths, so the shapes always match the rectangle
' of the latest call. Paint picks a fill bar from the push-button state, the skin style and the
' live mouse state. It then hands text and image to the shared DrawImageText overload that takes a
' DataGridViewCellStyle, and finally draws the border, the focus outline and the inner bevel.
' DrawImageTextContainer is a settings object that the designer can expand; its own DrawImageText
' splits a rectangle between image and text by TextImageRelation and draws both, optionally
' rotated and with a one-pixel shadow.
Imports RenraRia.Dialog.Routinen
Imports RenraRia.Dialog.Routinen.Drawing.ColorButton
Imports System.Drawing.Drawing2D
Imports System.ComponentModel

Namespace RenraRia.Dialog.Routinen.Drawing
	Partial Public Class Button
		''' <summary>
		''' Owns two frame pens, the border, focus and area paths and a clip Region, so callers must
		''' Dispose it. For the four known styles, the path and region objects are disposed and
		''' rebuilt on every CalculateBorder call.
		''' </summary>
		Public Class ButtonProperties
			Implements IDisposable

			''' <summary>
			''' Chooses which Calculate*Border routine CalculateBorder runs, and whether Paint
			''' insets the bevel rectangle by 2 (Standard) or by 1 pixel. UserControl also gets
			''' 2-pixel frame pens in the constructor and no bevel lines.
			''' </summary>
			Public Property ButtonStyle() As ColorButton.ColorButtonStyle

			''' <summary>
			''' The frame pens are created once in the constructor and reused on every paint; both
			''' disabled branches of Paint take the disabled pen, and the other states take the
			''' normal one.
			''' </summary>
			Private _FramePen As Pen
			Private _FramePenDisabled As Pen

			''' <summary>
			''' Holds the rectangle of the latest CalculateBorder call. CalculateUserControlBorder
			''' overwrites it with a grown rectangle, and Paint derives its text and bevel
			''' rectangles from this field rather than from its argument.
			''' </summary>
			Private _ClientRectangle As Rectangle
			''' <summary>
			''' The border is stroked with the frame pen, the focus path with the focus-state pen,
			''' and the area is filled with the background bar. A Nothing border means no frame line
			''' is drawn.
			''' </summary>
			Private _DrawPathBorder As GraphicsPath
			Private _DrawPathFocus As GraphicsPath
			Private _DrawPathArea As GraphicsPath

			''' <summary>
			''' Set by Flat, UserControl, Modern and the non-Windows8 Standard branch; the Windows8
			''' Standard branch leaves it Nothing after ReleaseBorder.
			''' </summary>
			Private _Region As Region

			''' <summary>
			''' CheckedColor fills the bar of a checked button that is not under the mouse, through
			''' BarType.UserDefined. Dispose resets all three colors to an empty Color.
			''' </summary>
			Public Property HotColor As Color = Color.LightCyan
			Public Property PressedColor As Color = Color.LightSkyBlue
			Public Property CheckedColor As Color = Color.Gold

			Public Property CheckOnClick As Boolean = False
			''' <summary>
			''' Checked adds the gold focus outline and the inner bevel lines in Paint and
			''' PaintFrame, and selects CheckedColor as the bar fill.
			''' </summary>
			Public Property Checked As Boolean = False

			''' <summary>
			''' ForeColor is the text brush for the Normal state and for the Default state when the
			''' button is neither hovered nor pressed. BackColor picks the bar type when the button
			''' is not checked.
			''' </summary>
			Public Property ForeColor As Color = SystemColors.ControlText
			Public Property BackColor As Color = SystemColors.Control

			''' <summary>
			''' Paint passes Wrap as the MultiLine argument of DrawImageText. Enabled chooses
			''' between the disabled and the active branch of the Default state, and is also passed
			''' as the hotkey-prefix switch.
			''' </summary>
			Public Property Wrap As Boolean = True
			Public Property Enabled As Boolean = True

			''' <summary>
			''' Paint passes ImageAlignment, and below it TextAlignment and TextImageRelation,
			''' unchanged to the shared DrawImageText overload.
			''' </summary>
			Public Property ImageAlignment As ContentAlignment = ContentAlignment.MiddleCenter
			Public Property StretchImage As Boolean = False

			Public Property TextAlignment As ContentAlignment = ContentAlignment.MiddleCenter
            Public Property TextImageRelation As System.Windows.Forms.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay

			''' <summary>
			''' Equal padding shrinks the text rectangle by the same amount on every side. Unequal
			''' sides make Padding.All return -1, which Paint detects in order to apply each side
			''' separately.
			''' </summary>
			Public Property Padding As System.Windows.Forms.Padding = New System.Windows.Forms.Padding(0)

			''' <summary>
			''' A Text3D value above zero gives hovered and pressed captions the UpperLeft shadow;
			''' the idle and Normal captions use the value as it is.
			''' </summary>
			Public Property Text3D As ColorButton.Text3DDirection = ColorButton.Text3DDirection.None

			''' <summary>
			''' Creates both frame pens with a width chosen by style and stores the style.
			''' </summary>
			Public Sub New(ByVal ButtonStyle As ColorButton.ColorButtonStyle, Optional ShowFocusLine As Boolean = False, Optional Enabled As Boolean = False)
				Select Case ButtonStyle
					Case ColorButton.ColorButtonStyle.UserControl
						' The pen widths are fixed here, so changing ButtonStyle later changes the
						' paths but not these pens.
						_FramePen = New Pen(Color.FromArgb(112, 112, 112), 2.0F)
						_FramePenDisabled = New Pen(Color.FromArgb(173, 178, 181), 2.0F)
					Case Else
						Me._FramePen = New Pen(Color.FromArgb(112, 112, 112))
						Me._FramePenDisabled = New Pen(Color.FromArgb(173, 178, 181))
				End Select

				Me._ButtonStyle = ButtonStyle
			End Sub

			''' <summary>
			''' Stores r, releases the previous shapes and builds a new set for the current style.
			''' For a style outside the four cases nothing is released or rebuilt, so the shapes of
			''' the previous call stay in place.
			''' </summary>
			Public Sub CalculateBorder(ByVal r As Rectangle)
				Me._ClientRectangle = r
				Select Case Me._ButtonStyle
					Case ColorButton.ColorButtonStyle.Standard
						ReleaseBorder()
						CalculateStandardBorder()
					Case ColorButton.ColorButtonStyle.Flat
						ReleaseBorder()
						CalculateFlatBorder()
					Case ColorButton.ColorButtonStyle.UserControl
						ReleaseBorder()
						CalculateUserControlBorder()
					Case ColorButton.ColorButtonStyle.Modern
						ReleaseBorder()
						CalculateModernBorder()
				End Select
			End Sub

			''' <summary>
			''' Disposes and clears every path and the region so that each Calculate*Border routine
			''' starts from Nothing. The Flat and UserControl builders rely on this to leave the
			''' border unset, which makes Paint skip the frame line.
			''' </summary>
			Private Sub ReleaseBorder()
				If Me._DrawPathBorder IsNot Nothing Then Me._DrawPathBorder.Dispose()
				If Me._DrawPathFocus IsNot Nothing Then Me._DrawPathFocus.Dispose()
				If Me._DrawPathArea IsNot Nothing Then Me._DrawPathArea.Dispose()
				If Me._Region IsNot Nothing Then Me._Region.Dispose()
				' Clearing the fields after disposing keeps Dispose and the next release from
				' touching objects that are already disposed.
				Me._DrawPathBorder = Nothing
				Me._DrawPathFocus = Nothing
				Me._DrawPathArea = Nothing
				Me._Region = Nothing
			End Sub

			''' <summary>
			''' Builds the Standard-style shapes; the skin setting decides between a plain rectangle
			''' and the notched 12-point outline.
			''' </summary>
			Private Sub CalculateStandardBorder()
				Dim rect As Rectangle = Me._ClientRectangle

				Select Case RenraRia.Skin.Skin.SkinStyle
					Case RenraRia.Skin.Skin.SkinStyleMember.Windows8
						' GDI+ draws a rectangle outline that includes its right and bottom edge
						' pixels, so width and height are reduced by one to keep the frame inside
						' r. For 0,0,75,23 the outline ends at x=74 and y=22.
						rect.Width -= 1
						rect.Height -= 1
						Me._DrawPathBorder = New GraphicsPath()
						Me._DrawPathBorder.AddRectangle(rect)
						' The focus path is a separate copy of the border shape, so each field can
						' be disposed on its own.
						Me._DrawPathFocus = DirectCast(Me._DrawPathBorder.Clone(), GraphicsPath)
						' Restoring the size makes the fill area cover the full rectangle under
						' the frame.
						rect.Width += 1
						rect.Height += 1
						Me._DrawPathArea = New GraphicsPath()
						Me._DrawPathArea.AddRectangle(rect)
					' For other skins, the region is one pixel wider and taller than the border.
					' Focus and area share the outline inset by one pixel on each side, but as two
					' separate path objects.
					Case Else
						rect.Width += 1
						rect.Height += 1
						Me._Region = New Region(CalculateOldStandardPaths(rect))
						Me._DrawPathBorder = CalculateOldStandardPaths(Me._ClientRectangle)
						Me._DrawPathFocus = CalculateOldStandardPaths(Rectangle.Inflate(Me._ClientRectangle, -1, -1))
						Me._DrawPathArea = CalculateOldStandardPaths(Rectangle.Inflate(Me._ClientRectangle, -1, -1))
				End Select
			End Sub

			''' <summary>
			''' Returns a closed 12-point polygon: a rectangle inset 1 pixel at the left and top and
			''' 2 pixels at the right and bottom, with each corner cut by a one-pixel step. For rect
			''' 0,0,75,23 the points run (2,1) (72,1) (72,2) (73,2) (73,20) (72,20) (72,21) (2,21)
			''' (2,20) (1,20) (1,2) (2,2). The caller owns the returned path.
			''' </summary>
			Public Overloads Shared Function CalculateOldStandardPaths(ByVal rect As Rectangle) As GraphicsPath
				' New Point(11) gives indices 0 to 11, which is twelve points. Each point is
				' placed relative to earlier ones, so the figure keeps its shape for any rectangle
				' size.
				Dim borderPath As Point() = New Point(11) {}

				borderPath(0).X = rect.X + 2
				borderPath(0).Y = rect.Y + 1
				borderPath(1).X = rect.Right - 3
				borderPath(1).Y = borderPath(0).Y
				borderPath(2).X = borderPath(1).X
				borderPath(2).Y = borderPath(1).Y + 1
				borderPath(3).X = borderPath(2).X + 1
				borderPath(3).Y = borderPath(2).Y
				borderPath(4).X = borderPath(3).X
				borderPath(4).Y = rect.Bottom - 3
				borderPath(5).X = borderPath(1).X
				borderPath(5).Y = borderPath(4).Y
				borderPath(6).X = borderPath(5).X
				borderPath(6).Y = borderPath(5).Y + 1
				borderPath(7).X = borderPath(0).X
				borderPath(7).Y = borderPath(6).Y
				borderPath(8).X = borderPath(7).X
				borderPath(8).Y = borderPath(4).Y
				' Points 9 to 11 form the left side, one pixel further out than the start of the
				' top line, and lead back toward point 0.
				borderPath(9).X = borderPath(0).X - 1
				borderPath(9).Y = borderPath(8).Y
				borderPath(10).X = borderPath(9).X
				borderPath(10).Y = borderPath(3).Y
				borderPath(11).X = borderPath(8).X
				borderPath(11).Y = borderPath(2).Y

				' One type byte per point. The first starts the figure, the rest are lines and the
				' last closes it, so the figure has no curves.
				Dim types As Byte() = New Byte(borderPath.GetUpperBound(0)) {}

			    Dim i = 0
			    Dim upperBound As Integer = types.GetUpperBound(0)
			    While i <= upperBound
			        types(i) = CByte(PathPointType.Line)
			        i += 1
			    End While

				types(0) = CByte(PathPointType.Start)
				types(upperBound) = CByte(PathPointType.Line Or PathPointType.CloseSubpath)

				' The GraphicsPath constructor needs points and types of equal length, which holds
				' because both arrays are sized from borderPath.
				Return New GraphicsPath(borderPath, types)
			End Function

			''' <summary>
			''' The Flat style has no frame: the border stays Nothing and the region is 2 pixels
			''' wider and taller than the client. Focus and area use the client inset by 2 and
			''' passed through CalculateFlatPath; for 0,0,75,23 that gives the rectangle 1,1,72,20.
			''' </summary>
			Private Sub CalculateFlatBorder()
				Dim rect As Rectangle = Me._ClientRectangle
				rect.Width += 2
				rect.Height += 2

				Me._Region = New Region(rect)
				Me._DrawPathBorder = Nothing
				' Focus and area have the same shape but are separate objects, so ReleaseBorder
				' and Dispose can dispose each one.
				Me._DrawPathFocus = CalculateFlatPath(Rectangle.Inflate(Me._ClientRectangle, -2, -2))
				Me._DrawPathArea = CalculateFlatPath(Rectangle.Inflate(Me._ClientRectangle, -2, -2))
			End Sub

			''' <summary>
			''' Moves rect one pixel up and left and grows it by one, so the bottom-right corner
			''' stays fixed while the top-left corner moves outward; 2,2,71,19 becomes 1,1,72,20.
			''' Returns a new path that the caller must dispose.
			''' </summary>
			Public Overloads Shared Function CalculateFlatPath(ByVal rect As Rectangle) As GraphicsPath
				Dim path As New GraphicsPath()
				rect.Width += 1
				rect.Height += 1
				rect.X -= 1
				rect.Y -= 1
				path.AddRectangle(rect)
				Return path
			End Function

			''' <summary>
			''' Trims one pixel off the left edge only (X+1, Width-1, right edge unchanged) and uses
			''' the result for the region and the area; the focus path lies one pixel inside it.
			''' _ClientRectangle is then replaced by the trimmed rectangle grown by one on every
			''' side, so Paint's padding and bevel math run on that larger rectangle. For 0,0,75,23:
			''' rect is 1,0,74,23, the client becomes 0,-1,76,25 and the area path is 0,-1,75,24.
			''' </summary>
			Private Sub CalculateUserControlBorder()
				Dim rect As Rectangle = Me._ClientRectangle
				rect.X += 1
				rect.Width -= 1

				Me._Region = New Region(rect)
				Me._DrawPathBorder = Nothing
				Me._DrawPathFocus = CalculateFlatPath(Rectangle.Inflate(rect, -1, -1))
				Me._ClientRectangle = Rectangle.Inflate(rect, 1, 1)
				Me._DrawPathArea = CalculateFlatPath(rect)
			End Sub

			''' <summary>
			''' Builds rounded shapes with a base radius of 8. The region is the client grown by 1
			''' with radius 10; the border is the client with radius 8; the focus path is the client
			''' inset by 1 with radius 7; the area is shifted one pixel right and down with radius
			''' 6.
			''' </summary>
			Private Sub CalculateModernBorder()
				Const roundRectBorder As Integer = 8

				Me._Region = New Region(CalculateModernPath(Rectangle.Inflate(Me._ClientRectangle, 1, 1), roundRectBorder + 2))
				Me._DrawPathBorder = CalculateModernPath(Me._ClientRectangle, roundRectBorder)
				Me._DrawPathFocus = CalculateModernPath(Rectangle.Inflate(Me._ClientRectangle, -1, -1), roundRectBorder - 1)
				' The area keeps the client size but moves by 1,1. Its left and top edges
				' therefore lie inside the border, while its right and bottom edges land one pixel
				' further out than the border's.
				Dim rect As Rectangle = Me._ClientRectangle
				rect.X += 1
				rect.Y += 1
				Me._DrawPathArea = CalculateModernPath(rect, roundRectBorder - 2)
			End Sub

			''' <summary>
			''' Adds four quarter arcs clockwise from the top-left corner, each in a square of side
			''' 2*radius, and closes the figure so that straight edges join them. The right and
			''' bottom arcs end at r.Right-1 and r.Bottom-1, inside r. For 0,0,75,23 and radius 8,
			''' the arc boxes start at (0,0), (58,0), (58,6) and (0,6).
			''' </summary>
			Public Overloads Shared Function CalculateModernPath(ByVal r As Rectangle, Optional ByVal radius As Integer = 4) As GraphicsPath
				Dim path As New GraphicsPath()

				Dim rRound As New Rectangle(r.X, r.Y, radius * 2, radius * 2)
				path.AddArc(rRound, 180, 90)
				rRound.X = r.X + r.Width - 1 - radius * 2
				path.AddArc(rRound, 270, 90)
				rRound.Y = r.Y + r.Height - 1 - radius * 2
				path.AddArc(rRound, 0, 90)
				rRound.X = r.X
				path.AddArc(rRound, 90, 90)
				' CloseFigure adds the left edge, from the end of the last arc back to the start
				' of the first.
				path.CloseFigure()
				Return path
			End Function
		    ''' <summary>
		    ''' Gezieltes Zeichnen der Schaltfläche in angegebenem Bereich
		    ''' </summary>
		    ''' <param name="Ctrl">Schaltflächenkontrolle um fehlende Rahmenteilen durch andere Routine nachzuzeichnen</param>
		    ''' <param name="Text">Text der angezeigt werden soll</param>
		    ''' <param name="Picture">Bild das angezeigt werden soll</param>
		    ''' <param name="ClipRectangle">Bereich des GDI-Fensters</param>
		    ''' <param name="G">GDI-Objekt zum Zeichnen</param>
		    ''' <param name="Focus">Auswahl markieren</param>
		    Public Sub Paint(ByVal Ctrl As System.Windows.Forms.Control, ByVal CellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal Text As String, ByVal Picture As Image, ByVal ClipRectangle As Rectangle, ByVal G As System.Drawing.Graphics, Optional ByVal Focus As Boolean = False,
                             Optional ByVal State As System.Windows.Forms.VisualStyles.PushButtonState = System.Windows.Forms.VisualStyles.PushButtonState.Default)
                ' Platz berechnen, in dem gezeichnet werden kann
                CalculateBorder(ClipRectangle)

                ' Passed to the Standard, Black, Hover and Pressed bar calls while it still holds
                ' its default value; user-defined bars get fillColor instead.
                Dim Color_X As Color ' von Windows8-Routine nicht benötigt

                ' Bezugsrechteck für Zeichungen festlegen
                Dim rc As Rectangle = Me._ClientRectangle

                ' Padding.All is -1 when the four sides differ, and in that case each side is
                ' applied separately. Equal sides take the Inflate path, which shrinks each axis
                ' by twice the value; for example, Padding(3) on 75x23 gives 69x17.
                If Me._Padding.All <= -1 Then
                    rc.X += Me._Padding.Left
                    rc.Y += Me._Padding.Top
                    rc.Width -= (Me._Padding.Left + Me._Padding.Right)
                    rc.Height -= (Me._Padding.Top + Me._Padding.Bottom)
                Else
                    rc = Rectangle.Inflate(rc, 0 - Me._Padding.All, 0 - Me._Padding.All)
                End If

                Dim drawingPen As Pen = Nothing

				Dim highlight As Boolean = False
				Dim pressed As Boolean = False

                ' The bevel rectangle for the shadow and yellow lines drawn at the end: inset by 2
                ' for Standard and by 1 for every other style.
                Dim frameRect As Rectangle

				Select Case Me._ButtonStyle
					Case ColorButton.ColorButtonStyle.Standard
                        frameRect = Rectangle.Inflate(Me._ClientRectangle, -2, -2)
                    Case Else
                        frameRect = Rectangle.Inflate(Me._ClientRectangle, -1, -1)
                End Select

                Dim fillColor As Color

                ' The state decides the fill, the text brush, the text offset and the frame pen.
                ' Default additionally looks at Enabled, the skin, and the live mouse position and
                ' buttons.
                Select Case State
                    Case System.Windows.Forms.VisualStyles.PushButtonState.Default
                        ' Disabled look: the area is filled with the BackColor of the nearest
                        ' ancestor that is not Transparent. It falls back to SystemColors.Control
                        ' when Ctrl has no parent or every ancestor is transparent. Ctrl must not
                        ' be Nothing here.
                        If Me._Enabled = False Then ' Disabled
                            fillColor = SystemColors.Control
                            Dim parentCtrl As System.Windows.Forms.Control = Ctrl.Parent
                            Do While parentCtrl IsNot Nothing
                                If parentCtrl.BackColor <> Color.Transparent Then
                                    fillColor = parentCtrl.BackColor
                                    Exit Do
                                End If
                                parentCtrl = parentCtrl.Parent
                            Loop
                            Using sb As New SolidBrush(fillColor)
                                G.FillPath(sb, Me._DrawPathArea)
                            End Using

                            ' The text is drawn in GrayText with no shadow. The picture goes
                            ' through the gray conversion as a Bitmap; TryCast yields Nothing for
                            ' any other Image type.
                            DrawImageText(CellStyle, G, rc, Text, SystemBrushes.GrayText, Me._TextAlignment, Graphics.ConvertBitmapColorToGray(TryCast(Picture, System.Drawing.Bitmap)), Me._ImageAlignment,
                                          Me._TextImageRelation, Me._Wrap, Me._Enabled, False, ColorButton.Text3DDirection.None)

                            drawingPen = Me._FramePenDisabled
                        ElseIf Me._Enabled Then ' Default
                            ' Enabled Default state: the two skin branches match, except that
                            ' Windows8 uses DrawWin8Bar and every other skin uses DrawVistaBar.
                            Select Case RenraRia.Skin.Skin.SkinStyle
                                Case RenraRia.Skin.Skin.SkinStyleMember.Windows8
                                    ' The mouse is read live. Control.MousePosition is in screen
                                    ' coordinates and is converted to Ctrl client coordinates, so
                                    ' ClipRectangle must be in that same client space for the hit
                                    ' test to match.
                                    If ClipRectangle.Contains(Ctrl.PointToClient(Control.MousePosition)) Then
                                        ' Holding the left button over the button gives the
                                        ' pressed bar and, later, the offset caption; no button or
                                        ' any other button gives the hover bar.
                                        Select Case Control.MouseButtons
                                            Case MouseButtons.Left
                                                pressed = True

                                                fillColor = Me._PressedColor
                                                Graphics.DrawWin8Bar(Me._DrawPathArea, G, Graphics.BarType.Pressed, Color_X)
                                            Case Else
                                                highlight = True

                                                fillColor = Me._HotColor
                                                Graphics.DrawWin8Bar(Me._DrawPathArea, G, Graphics.BarType.Hover, Color_X)
                                        End Select
                                    Else
                                        ' When the mouse is not over the button, a checked button
                                        ' is filled with CheckedColor; otherwise BackColor picks
                                        ' the bar.
                                        If Me._Checked Then
                                            fillColor = Me._CheckedColor

                                            Graphics.DrawWin8Bar(Me._DrawPathArea, G, Graphics.BarType.UserDefined, fillColor)
                                        Else
                                            fillColor = Me._BackColor

                                            ' Color.Empty draws no bar at all. Color equality also
                                            ' compares known-color identity, so a color built with
                                            ' FromArgb that only has the value of
                                            ' SystemColors.Control falls to the user-defined
                                            ' branch, not the standard one.
                                            Select Case fillColor
                                                Case Color.Empty
                                                Case Color.Transparent, SystemColors.Control
                                                    Graphics.DrawWin8Bar(Me._DrawPathArea, G, Graphics.BarType.Standard, Color_X)
                                                Case Color.Black
                                                    Graphics.DrawWin8Bar(Me._DrawPathArea, G, Graphics.BarType.Black, Color_X)
                                                Case Else
                                                    Graphics.DrawWin8Bar(Me._DrawPathArea, G, Graphics.BarType.UserDefined, fillColor)
                                            End Select
                                        End If
                                    End If
                                Case Else
                                    If ClipRectangle.Contains(Ctrl.PointToClient(Control.MousePosition)) Then
                                        Select Case Control.MouseButtons
                                            Case MouseButtons.Left
                                                pressed = True

                                                fillColor = Me._PressedColor
                                                Graphics.DrawVistaBar(Me._DrawPathArea, G, Graphics.BarType.Pressed, Color_X)
                                            Case Else
                                                highlight = True

                                                fillColor = Me._HotColor
                                                Graphics.DrawVistaBar(Me._DrawPathArea, G, Graphics.BarType.Hover, Color_X)
                                        End Select
                                    Else
                                        If Me._Checked Then
                                            fillColor = Me._CheckedColor

                                            Graphics.DrawVistaBar(Me._DrawPathArea, G, Graphics.BarType.UserDefined, fillColor)
                                        Else
                                            fillColor = Me._BackColor

                                            Select Case fillColor
                                                Case Color.Empty
                                                Case Color.Transparent, SystemColors.Control
                                                    Graphics.DrawVistaBar(Me._DrawPathArea, G, Graphics.BarType.Standard, Color_X)
                                                Case Color.Black
                                                    Graphics.DrawVistaBar(Me._DrawPathArea, G, Graphics.BarType.Black, Color_X)
                                                Case Else
                                                    Graphics.DrawVistaBar(Me._DrawPathArea, G, Graphics.BarType.UserDefined, fillColor)
                                            End Select
                                        End If
                                    End If
                            End Select

                            ' captionFocusState is fixed at True, so the chain below tests
                            ' highlight first, then pressed, and otherwise draws the idle caption.
                            Const captionFocusState As Boolean = True

                            ' The hover caption uses ControlText instead of ForeColor and turns
                            ' any positive Text3D into the UpperLeft shadow.
                            If captionFocusState = highlight Then
                                ' Enabled is passed as the HotKeyPrefix argument, so the mnemonic
                                ' underline shows only on an enabled button. The caption appears
                                ' only when CellStyle is given, because that overload returns on
                                ' Nothing and takes its font from CellStyle.
                                DrawImageText(CellStyle, G, rc, Text, SystemBrushes.ControlText, Me._TextAlignment, Picture, Me._ImageAlignment, Me._TextImageRelation, Me._Wrap, Me._Enabled, False,
                                              If(Me.Text3D > 0, ColorButton.Text3DDirection.UpperLeft, ColorButton.Text3DDirection.None))
                            ElseIf captionFocusState = pressed Then
                                ' Shifting the caption one pixel right and down makes the pressed
                                ' button look pushed in.
                                rc.Offset(1, 1)
                                DrawImageText(CellStyle, G, rc, Text, SystemBrushes.ControlText, Me._TextAlignment, Picture, Me._ImageAlignment, Me._TextImageRelation, Me._Wrap, Me._Enabled, False,
                                              If(Me.Text3D > 0, ColorButton.Text3DDirection.UpperLeft, ColorButton.Text3DDirection.None))
                            Else
                                ' The idle caption uses ForeColor and the configured Text3D. This
                                ' brush is created per paint and disposed by Using, whereas the
                                ' system brushes used elsewhere are shared and are not disposed.
                                Using backBrush As New SolidBrush(Me._ForeColor)
                                    DrawImageText(CellStyle, G, rc, Text, backBrush, Me._TextAlignment, Picture, Me._ImageAlignment, Me._TextImageRelation, Me._Wrap, Me._Enabled, False, Me._Text3D)
                                End Using
                            End If

                            drawingPen = Me._FramePen
                        End If
                    ' The Normal state ignores the mouse and Enabled. The bar comes from Checked
                    ' and BackColor as in the idle Default case, with a ForeColor caption and the
                    ' regular frame pen.
                    Case System.Windows.Forms.VisualStyles.PushButtonState.Normal
                        Select Case RenraRia.Skin.Skin.SkinStyle
                            Case RenraRia.Skin.Skin.SkinStyleMember.Windows8
                                If Me._Checked Then
                                    fillColor = Me._CheckedColor

                                    Graphics.DrawWin8Bar(Me._DrawPathArea, G, Graphics.BarType.UserDefined, fillColor)
                                Else
                                    fillColor = Me._BackColor

                                    Select Case fillColor
                                        Case Color.Empty
                                        Case Color.Transparent, SystemColors.Control
                                            Graphics.DrawWin8Bar(Me._DrawPathArea, G, Graphics.BarType.Standard, Color_X)
                                        Case Color.Black
                                            Graphics.DrawWin8Bar(Me._DrawPathArea, G, Graphics.BarType.Black, Color_X)
                                        Case Else
                                            Graphics.DrawWin8Bar(Me._DrawPathArea, G, Graphics.BarType.UserDefined, fillColor)
                                    End Select
                                End If
                            Case Else
                                If Me._Checked Then
                                    fillColor = Me._CheckedColor

                                    Graphics.DrawVistaBar(Me._DrawPathArea, G, Graphics.BarType.UserDefined, fillColor)
                                Else
                                    fillColor = Me._BackColor

                                    Select Case fillColor
                                        Case Color.Empty
                                        Case Color.Transparent, SystemColors.Control
                                            Graphics.DrawVistaBar(Me._DrawPathArea, G, Graphics.BarType.Standard, Color_X)
                                        Case Color.Black
                                            Graphics.DrawVistaBar(Me._DrawPathArea, G, Graphics.BarType.Black, Color_X)
                                        Case Else
                                            Graphics.DrawVistaBar(Me._DrawPathArea, G, Graphics.BarType.UserDefined, fillColor)
                                    End Select
                                End If
                        End Select

                        Using backBrush As New SolidBrush(Me._ForeColor)
                            DrawImageText(CellStyle, G, rc, Text, backBrush, Me._TextAlignment, Picture, Me._ImageAlignment, Me._TextImageRelation, Me._Wrap, Me._Enabled, False, Me._Text3D)
                        End Using

                        drawingPen = Me._FramePen
                    ' Hot state: hover bar and ControlText caption. Setting highlight also
                    ' suppresses the blue focus outline below.
                    Case System.Windows.Forms.VisualStyles.PushButtonState.Hot
                        highlight = True
                        fillColor = Me._HotColor

                        Select Case RenraRia.Skin.Skin.SkinStyle
                            Case RenraRia.Skin.Skin.SkinStyleMember.Windows8
                                Graphics.DrawWin8Bar(Me._DrawPathArea, G, Graphics.BarType.Hover, Color_X)
                            Case Else
                                Graphics.DrawVistaBar(Me._DrawPathArea, G, Graphics.BarType.Hover, Color_X)
                        End Select


                        DrawImageText(CellStyle, G, rc, Text, SystemBrushes.ControlText, Me._TextAlignment, Picture, Me._ImageAlignment, Me._TextImageRelation, Me._Wrap, Me._Enabled, False,
                                      If(Me.Text3D > 0, ColorButton.Text3DDirection.UpperLeft, ColorButton.Text3DDirection.None))

                        drawingPen = Me._FramePen
                    ' Pressed state: pressed bar and a caption offset by 1,1. The pressed flag
                    ' feeds only the caption choice of the Default branch, not the frame or focus
                    ' drawing.
                    Case System.Windows.Forms.VisualStyles.PushButtonState.Pressed
                        fillColor = Me._PressedColor
                        pressed = True
                        Select Case RenraRia.Skin.Skin.SkinStyle
                            Case RenraRia.Skin.Skin.SkinStyleMember.Windows8
                                Graphics.DrawWin8Bar(Me._DrawPathArea, G, Graphics.BarType.Pressed, Color_X)
                            Case Else
                                Graphics.DrawVistaBar(Me._DrawPathArea, G, Graphics.BarType.Pressed, Color_X)
                        End Select


                        rc.Offset(1, 1)
                        DrawImageText(CellStyle, G, rc, Text, SystemBrushes.ControlText, Me._TextAlignment, Picture, Me._ImageAlignment, Me._TextImageRelation, Me._Wrap, Me._Enabled, False,
                                      If(Me.Text3D > 0, ColorButton.Text3DDirection.UpperLeft, ColorButton.Text3DDirection.None))

                        drawingPen = Me._FramePen
                    ' The Disabled state mirrors the disabled Default branch: ancestor background
                    ' fill, grayed picture, GrayText caption and the disabled frame pen.
                    Case System.Windows.Forms.VisualStyles.PushButtonState.Disabled ' Disabled
                        fillColor = SystemColors.Control
                        Dim parentCtrl As System.Windows.Forms.Control = Ctrl.Parent
                        Do While parentCtrl IsNot Nothing
                            If parentCtrl.BackColor <> Color.Transparent Then
                                fillColor = parentCtrl.BackColor
                                Exit Do
                            End If
                            parentCtrl = parentCtrl.Parent
                        Loop
                        Using sb As New SolidBrush(fillColor)
                            G.FillPath(sb, Me._DrawPathArea)
                        End Using

                        DrawImageText(CellStyle, G, rc, Text, SystemBrushes.GrayText, Me._TextAlignment, Graphics.ConvertBitmapColorToGray(TryCast(Picture, System.Drawing.Bitmap)),
                                      Me._ImageAlignment, Me._TextImageRelation, Me._Wrap, Me._Enabled, False, ColorButton.Text3DDirection.None)

                        drawingPen = Me._FramePenDisabled
                    ' Any other state paints neither fill nor caption.
                    Case Else

                End Select

                ' Rahmen
                If Not (Me._DrawPathBorder Is Nothing) Then
                    ' Only Standard and Modern build a border path; Flat and UserControl leave it
                    ' Nothing and get no frame line.
                    G.DrawPath(drawingPen, Me._DrawPathBorder)
                End If

                ' If the button is focused and not hovered, the highlight outline is drawn and the
                ' method stops unless Checked. Otherwise a checked button gets a gold outline, and
                ' an unchecked one is outlined with the white-transparent pen before the method
                ' ends. So the bevel lines below appear only on checked buttons.
                If Not highlight AndAlso Focus Then
                    G.DrawPath(SystemPens.Highlight, Me._DrawPathFocus)
                    If Not Me._Checked Then Exit Sub
                ElseIf Me._Checked Then
                    G.DrawPath(Pens.Gold, Me._DrawPathFocus)
                Else
                    G.DrawPath(Graphics.PenWhiteTransparent, Me._DrawPathFocus)
                    Exit Sub
                End If

                ' Draws a bevel inside frameRect for every style except UserControl: shadow lines
                ' along the top and left, yellow lines along the bottom and right. For Standard on
                ' 0,0,75,23, frameRect is 2,2,71,19, which gives top (3,3)-(70,3), left
                ' (3,3)-(3,18), bottom (3,19)-(71,19) and right (71,3)-(71,19).
                If Me._ButtonStyle <> ColorButton.ColorButtonStyle.UserControl Then
                    G.DrawLine(SystemPens.ButtonShadow, frameRect.X + 1, frameRect.Y + 1, frameRect.Right - 3, frameRect.Y + 1)
                    G.DrawLine(SystemPens.ButtonShadow, frameRect.X + 1, frameRect.Y + 1, frameRect.X + 1, frameRect.Bottom - 3)

                    G.DrawLine(Pens.Yellow, frameRect.X + 1, frameRect.Bottom - 2, frameRect.Right - 2, frameRect.Bottom - 2)
                    G.DrawLine(Pens.Yellow, frameRect.Right - 2, frameRect.Y + 1, frameRect.Right - 2, frameRect.Bottom - 2)
                End If
            End Sub
            ''' <summary>
            ''' Zeichnen der Schaltfläche in angegebenem Bereich mit Rahmenfarbe
            ''' </summary>
            ''' <param name="R">Bereich für Anzeige der Schaltfläche</param>
            ''' <param name="G">GDI-Objekt zum Zeichnen</param>
            ''' <param name="BorderColor">Färbungsart des Bechriftungsrahmen</param>
            ''' <param name="Focus">Auswahl markieren</param>
            Public Sub PaintFrame(ByVal R As Rectangle, ByVal G As System.Drawing.Graphics, ByVal BorderColor As Color, Optional ByVal Clip As Boolean = False, Optional ByVal Focus As Boolean = False, Optional ByVal UseRectangleAnimateState As Boolean = False)
                ' Platz berechnen, in dem gezeichnet werden kann
                CalculateBorder(R)

                ' Bezugsrechteck für Zeichungen festlegen
                Dim rc As Rectangle = Me._ClientRectangle

                If Me._Padding.All <= -1 Then
                    rc.X += Me._Padding.Left
                    rc.Y += Me._Padding.Top
                    rc.Width -= (Me._Padding.Left + Me._Padding.Right)
                    rc.Height -= (Me._Padding.Top + Me._Padding.Bottom)
                Else
                    rc = Rectangle.Inflate(rc, 0 - Me._Padding.All, 0 - Me._Padding.All)
                End If

                ' Uses the same bevel-rectangle rule as Paint: inset 2 for Standard and 1
                ' otherwise.
                Dim frameRect As Rectangle

                Select Case Me._ButtonStyle
                    Case ColorButton.ColorButtonStyle.Standard
                        frameRect = Rectangle.Inflate(Me._ClientRectangle, -2, -2)
                    Case Else
                        frameRect = Rectangle.Inflate(Me._ClientRectangle, -1, -1)
                End Select

                ' Unlike Paint, the frame pen is made from BorderColor for this call and disposed
                ' right after. Styles without a border path draw no frame here.
                Using P As New Pen(BorderColor)
                    If Not (Me._DrawPathBorder Is Nothing) Then
                        G.DrawPath(P, Me._DrawPathBorder)
                    End If
                End Using

                ' With Clip set and Focus clear, the highlight outline is drawn and the method
                ' stops unless Checked. The gold and white-transparent cases follow Paint, so
                ' again only checked buttons get the bevel lines.
                If Not Focus AndAlso Clip Then
                    G.DrawPath(SystemPens.Highlight, Me._DrawPathFocus)
                    If Not Me._Checked Then Exit Sub
                ElseIf Me._Checked Then
                    G.DrawPath(Pens.Gold, Me._DrawPathFocus)
                Else
                    G.DrawPath(Graphics.PenWhiteTransparent, Me._DrawPathFocus)
                    Exit Sub
                End If

                ' The same bevel lines as in Paint, skipped for UserControl.
                If Me._ButtonStyle <> ColorButton.ColorButtonStyle.UserControl Then
                    G.DrawLine(SystemPens.ButtonShadow, frameRect.X + 1, frameRect.Y + 1, frameRect.Right - 3, frameRect.Y + 1)
                    G.DrawLine(SystemPens.ButtonShadow, frameRect.X + 1, frameRect.Y + 1, frameRect.X + 1, frameRect.Bottom - 3)

                    G.DrawLine(Pens.Yellow, frameRect.X + 1, frameRect.Bottom - 2, frameRect.Right - 2, frameRect.Bottom - 2)
                    G.DrawLine(Pens.Yellow, frameRect.Right - 2, frameRect.Y + 1, frameRect.Right - 2, frameRect.Bottom - 2)
                End If
            End Sub

#Region "IDisposable Support"
			''' <summary>
			''' Guards against running the cleanup twice.
			''' </summary>
			Private disposedValue As Boolean ' So ermitteln Sie überflüssige Aufrufe

			' IDisposable
			Protected Overridable Sub Dispose(ByVal disposing As Boolean)
				' Managed resources are released only when disposing is True, but the flag is set
				' in both cases.
				If Not Me.disposedValue Then
					If disposing Then
						Me._FramePen.Dispose()
						Me._FramePenDisabled.Dispose()
						' Every Calculate*Border routine builds the focus and area paths together,
						' so one Nothing check covers both.
						If Not (Me._DrawPathArea Is Nothing) Then
							Me._DrawPathFocus.Dispose()
							Me._DrawPathArea.Dispose()
						End If
						If Not (Me._DrawPathBorder Is Nothing) Then
							Me._DrawPathBorder.Dispose()
						End If

						' An empty Color equals Color.Empty, which the bar selection in Paint
						' treats as no bar.
						Me._ForeColor = New Color()
						Me._BackColor = New Color()
						If Not (Me._Region Is Nothing) Then
							Me._Region.Dispose()
						End If

						' dummy is never assigned, so it holds the default Color, which is
						' Color.Empty.
						Dim dummy As Color
						Me.HotColor = dummy
						Me.PressedColor = dummy
						Me.CheckedColor = dummy
					End If
				End If
				Me.disposedValue = True
			End Sub

			' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Modell richtig zu implementieren.
			Public Sub Dispose() Implements IDisposable.Dispose
				' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode in Dispose(ByVal disposing As Boolean) ein.
				Dispose(True)
				GC.SuppressFinalize(Me)
			End Sub
#End Region

		End Class


		''' <summary>
		''' isn type converter, you gain the abilty to expand the component and set its sub values in designer property browser.
		''' </summary>
		<TypeConverter(GetType(ExpandableObjectConverter))>
		Public Class DrawImageTextContainer
			''' <summary>
			''' DefaultValue attributes only tell the designer which value counts as the default for
			''' reset and serialization. The constructor assigns the actual start values.
			''' </summary>
			<DefaultValue(GetType(Font), "Microsoft Sans Serif; 8,25pt")>
            <DescriptionAttribute("Attribute für TabReiter")>
            Public Property Font() As Font
            <DefaultValue(GetType(ContentAlignment), "MiddleCenter"), Description("Textanordnung")>
            Public Property TextAlignment() As ContentAlignment
            <DefaultValue(GetType(System.Drawing.Text.HotkeyPrefix), "Hide"),
             Description("HotKey-Anzeige")>
            Public Property HotKeyPrefix() As System.Drawing.Text.HotkeyPrefix
            <DefaultValue(GetType(StringTrimming), "None")>
            <DescriptionAttribute("Textumbruchart festlegen")>
            Public Property TextTrimming() As StringTrimming
            <DefaultValue(GetType(Boolean), "False")>
            <DescriptionAttribute("Textumbruch festlegen")>
            Public Property TextWrap() As Boolean
            <DefaultValue(GetType(System.Windows.Forms.TextImageRelation), "Overlay")>
            <DescriptionAttribute("Bild zu Textanordnung festlegen")>
            Public Property TextImageRelation() As System.Windows.Forms.TextImageRelation
            <DefaultValue(GetType(ContentAlignment), "MiddleCenter")>
            <DescriptionAttribute("Bildanordnung")>
            Public Property ImageAlign() As ContentAlignment
            <DefaultValue(GetType(Boolean), "False")>
            <DescriptionAttribute("Legt fest, ob Bild gestreckt werden soll")>
            Public Property StretchImage() As Boolean
            ''' <summary>
            ''' Text3D starts as LowerRight, so DrawImageText draws a white-transparent shadow one
            ''' pixel down and right whenever useCompatibleTextRendering is True and the caller
            ''' passes no other direction.
            ''' </summary>
            <DefaultValue(GetType(Graphics.Text3DDirection), "LowerRight")>
            <DescriptionAttribute("3D-Text-Anzeige festlegen")>
            Public Property Text3D() As Graphics.Text3DDirection
            <Description("Textrichtung"), DefaultValue(GetType(OrientationFlag), "Horizontal")>
            Public Property Orientation() As OrientationFlag
            ''' <summary>
            ''' Vertical adds DirectionVertical to the string format and makes DrawImageText draw
            ''' the text rotated by 180 degrees.
            ''' </summary>
            Public Enum OrientationFlag As Integer
                Horizontal = 0
                Vertical = 1
            End Enum

			''' <summary>
			''' Font takes Control.DefaultFont of the running system rather than a fixed font; the
			''' other properties get the values named in their attributes.
			''' </summary>
			Public Sub New()
				Me.Font = System.Windows.Forms.Control.DefaultFont
				Me.TextAlignment = ContentAlignment.MiddleCenter
                Me.HotKeyPrefix = System.Drawing.Text.HotkeyPrefix.Hide
				Me.TextTrimming = StringTrimming.None
				Me.TextWrap = False
                Me.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
                Me.ImageAlign = ContentAlignment.MiddleCenter
                Me.StretchImage = False
                Me.Text3D = Graphics.Text3DDirection.LowerRight
                Me.Orientation = OrientationFlag.Horizontal
            End Sub

			''' <summary>
			''' Draw Image And Text With Three Dimensional Effect
			''' </summary>
			''' <param name="str">string to draw</param>
			''' <param name="G">graphic object to draw with</param>
			''' <param name="rect">Rectangle to draw string and image in</param>
			''' <param name="b">Brush Object To Draw String</param>
			''' <param name="backImage">image to draw</param>
			''' <param name="useCompatibleTextRendering">apply the three dimensional effect</param>
			''' <param name="textFont">font to draw with</param>
			''' <param name="text3DStyle">text in three dimensional type</param>
            Public Sub DrawImageText(ByVal [str] As String, ByVal G As System.Drawing.Graphics, ByVal rect As Rectangle, ByVal B As System.Drawing.Brush, Optional ByVal backImage As System.Drawing.Image = Nothing, Optional ByVal useCompatibleTextRendering As Boolean = True, Optional textFont As System.Drawing.Font = Nothing, Optional ByVal text3DStyle As Graphics.Text3DDirection = Graphics.Text3DDirection.Unknown)
                ' Draws within rect shrunk by 3 pixels on each side. A Nothing textFont falls back
                ' to the Font property and an Unknown text3DStyle to Text3D, so callers can
                ' override either one per call.
                Dim bounds As Rectangle = Rectangle.Inflate(rect, -3, -3)
                If textFont Is Nothing Then textFont = Me._Font
                If text3DStyle = Graphics.Text3DDirection.Unknown Then text3DStyle = Me.Text3D

                Dim imageSize As Size
                Dim textSize As Size

                ' The StringFormat is disposed when drawing ends. For empty or Nothing text it
                ' keeps its defaults, because only non-empty text sets wrap, direction, hotkey,
                ' trimming and alignment.
                Using textFormat = New StringFormat()

                    If Not String.IsNullOrEmpty([str]) Then
                        With textFormat
                            ' Assigning NoWrap replaces all flags, and DirectionVertical is then
                            ' ORed onto whatever is set, so both can apply together.
                            If Not Me._TextWrap Then .FormatFlags = StringFormatFlags.NoWrap
                            If Me._Orientation = OrientationFlag.Vertical Then .FormatFlags = .FormatFlags Or StringFormatFlags.DirectionVertical

                            .HotkeyPrefix = Me._HotKeyPrefix

                            .Trimming = Me._TextTrimming

                            ' Maps the 3x3 ContentAlignment grid: the column goes to Alignment
                            ' (Near, Center or Far) and the row to LineAlignment (top Near, middle
                            ' Center, bottom Far).
                            Select Case Me._TextAlignment
                                Case ContentAlignment.BottomCenter
                                    .Alignment = StringAlignment.Center
                                    .LineAlignment = StringAlignment.Far
                                Case ContentAlignment.BottomLeft
                                    .Alignment = StringAlignment.Near
                                    .LineAlignment = StringAlignment.Far
                                Case ContentAlignment.BottomRight
                                    .Alignment = StringAlignment.Far
                                    .LineAlignment = StringAlignment.Far
                                Case ContentAlignment.MiddleCenter
                                    .Alignment = StringAlignment.Center
                                    .LineAlignment = StringAlignment.Center
                                Case ContentAlignment.MiddleLeft
                                    .Alignment = StringAlignment.Near
                                    .LineAlignment = StringAlignment.Center
                                Case ContentAlignment.MiddleRight
                                    .Alignment = StringAlignment.Far
                                    .LineAlignment = StringAlignment.Center
                                Case ContentAlignment.TopCenter
                                    .Alignment = StringAlignment.Center
                                    .LineAlignment = StringAlignment.Near
                                Case ContentAlignment.TopLeft
                                    .Alignment = StringAlignment.Near
                                    .LineAlignment = StringAlignment.Near
                                Case ContentAlignment.TopRight
                                    .Alignment = StringAlignment.Far
                                    .LineAlignment = StringAlignment.Near
                            End Select
                        End With
                    End If

                    ' Without an image its size is empty, so the layouts below give the text all
                    ' the space beside a zero-size image.
                    If backImage IsNot Nothing Then
                        imageSize = backImage.Size
                    Else
                        imageSize = Size.Empty
                    End If

                    'only return a width as we will draw single line of text
                    textSize = G.MeasureString([str], textFont, bounds.Width, textFormat).ToSize()
                    'make Size.Height have textHeight so text does not get
                    'cut off if it is too long
                    If textSize.Height > bounds.Height Then textSize.Height = bounds.Height

                    ' Splits bounds between image and text; imageRect becomes Rectangle.Empty when
                    ' no height is left for the image.
                    Dim imageRect As Rectangle, stringRect As Rectangle
                    Select Case Me._TextImageRelation
                        ' Overlay: image and text share the whole of bounds, and the text is drawn
                        ' over the image.
                        Case System.Windows.Forms.TextImageRelation.Overlay
                            stringRect = bounds
                            imageRect = bounds
                            Exit Select

                        ' Image above text. If both heights together exceed bounds, the text keeps
                        ' its measured height at the bottom and the image gets the rest. Otherwise
                        ' the image gets its own height plus half the spare height: bounds 40
                        ' high, image 16 and text 14 leave 10 spare, so imageRect is 21 high and
                        ' stringRect starts 21 down with a height of 19.
                        Case System.Windows.Forms.TextImageRelation.ImageAboveText
                            Dim totalImageHeight As Integer = imageSize.Height + textSize.Height
                            If totalImageHeight > bounds.Height Then
                                stringRect = New Rectangle(New Point(bounds.X, bounds.Y + bounds.Height - textSize.Height), New Size(bounds.Width, textSize.Height))
                                imageRect = New Rectangle(bounds.Location, New Size(bounds.Width, bounds.Height - stringRect.Height))
                            Else
                                imageRect = New Rectangle(bounds.Location, New Size(bounds.Width, imageSize.Height + ((bounds.Height - totalImageHeight) >> 1)))
                                stringRect = New Rectangle(New Point(bounds.X, bounds.Y + imageRect.Height), New Size(bounds.Width, bounds.Height - imageRect.Height))
                            End If

                            'if there is no space for the image, then do not draw it.
                            If imageRect.Height <= 0 Then imageRect = Rectangle.Empty
                            Exit Select

                        ' Text above image, the mirror of the case above: the text gets its height
                        ' plus half the spare height, and the image gets everything below it.
                        Case System.Windows.Forms.TextImageRelation.TextAboveImage
                            Dim totalImageHeight As Integer = imageSize.Height + textSize.Height
                            If totalImageHeight > bounds.Height Then
                                stringRect = New Rectangle(bounds.Location, New Size(bounds.Width, textSize.Height))
                                imageRect = New Rectangle(New Point(bounds.X, bounds.Y + textSize.Height), New Size(bounds.Width, bounds.Height - stringRect.Height))
                            Else
                                stringRect = New Rectangle(bounds.Location, New Size(bounds.Width, textSize.Height + ((bounds.Height - totalImageHeight) >> 1)))
                                imageRect = New Rectangle(New Point(bounds.X, bounds.Y + stringRect.Height), New Size(bounds.Width, bounds.Height - stringRect.Height))
                            End If

                            'if there is no space for the image, then do not draw it.
                            If imageRect.Height <= 0 Then imageRect = Rectangle.Empty
                            Exit Select

                        ' Image before text, from left to right. fits is cleared only when the
                        ' text is too tall and the combined width is too wide; then the text gets
                        ' all of bounds and no image is drawn.
                        Case System.Windows.Forms.TextImageRelation.ImageBeforeText
                            Dim totalImageWidth As Integer = imageSize.Width + textSize.Width

                            Dim fits = True
                            If textSize.Height > bounds.Height AndAlso totalImageWidth > bounds.Width Then fits = False

                            If Not fits Then
                                stringRect = bounds
                                imageRect = Rectangle.Empty
                            Else
                                Dim stringWidth As Integer

                                ' For an image wider than bounds, the text width is narrowed in
                                ' steps of 10 from bounds.Width toward 0 while the measured text
                                ' still fits the height, and the last width that fits is kept.
                                ' With bounds 100 wide, if 60 is the first width that is too tall,
                                ' the text gets 70 pixels on the right and the image the remaining
                                ' 30 on the left.
                                If imageSize.Width > bounds.Width Then 'If the image will not fit, then ignore the text width.
                                    textSize = G.MeasureString([str], textFont, bounds.Width - imageSize.Width, textFormat).ToSize()
                                    stringWidth = bounds.Width
                                    For iWidth = bounds.Width To 0 Step -10
                                        textSize = G.MeasureString([str], textFont, iWidth, textFormat).ToSize()
                                        If textSize.Height > bounds.Height Then Exit For
                                        stringWidth = iWidth
                                    Next

                                    stringRect = New Rectangle(New Point(bounds.X + bounds.Width - stringWidth, bounds.Y), New Size(stringWidth, bounds.Height))
                                    imageRect = New Rectangle(bounds.Location, New Size(bounds.Width - stringRect.Width, bounds.Height))
                                ElseIf totalImageWidth > bounds.Width Then
                                    ' The combined width is too wide but the image fits: the image
                                    ' gets its own width, and the text gets whatever is left to
                                    ' its right.
                                    imageRect = New Rectangle(bounds.Location, New Size(imageSize.Width, bounds.Height))
                                    stringRect = New Rectangle(New Point(bounds.X + imageRect.Width, bounds.Y), New Size(bounds.Width - imageRect.Width, bounds.Height))
                                Else 'Layout the image and then the text to fit whatever space remains.
                                    ' Everything fits: the image column gets the image width plus
                                    ' half the spare width. Bounds 100 wide, image 16 and text 40
                                    ' leave 44 spare, so the image column is 38 wide and the text
                                    ' starts at x+38 with a width of 62.
                                    imageRect = New Rectangle(bounds.Location, New Size(imageSize.Width + ((bounds.Width - totalImageWidth) >> 1), bounds.Height))
                                    stringRect = New Rectangle(New Point(bounds.X + imageRect.Width, bounds.Y), New Size(bounds.Width - imageRect.Width, bounds.Height))
                                End If

                                'if there is no space for the image, then do not draw it.
                                If imageRect.Height = 0 Then
                                    imageRect = Rectangle.Empty
                                End If
                            End If

                        ' Text before image, the mirror of the previous case: the text column is
                        ' on the left and the image takes the remainder on the right. In the
                        ' narrowing loop the text keeps the left part.
                        Case System.Windows.Forms.TextImageRelation.TextBeforeImage
                            Dim totalImageWidth As Integer = imageSize.Width + textSize.Width

                            Dim fits = True
                            If textSize.Height > bounds.Height AndAlso totalImageWidth > bounds.Width Then fits = False

                            If Not fits Then
                                stringRect = bounds
                                imageRect = Rectangle.Empty
                            Else
                                Dim stringWidth As Integer

                                If imageSize.Width > bounds.Width Then 'If the image will not fit, then ignore the text width.
                                    textSize = G.MeasureString([str], textFont, bounds.Width - imageSize.Width, textFormat).ToSize()
                                    stringWidth = bounds.Width
                                    For iWidth = bounds.Width To 0 Step -10
                                        textSize = G.MeasureString([str], textFont, iWidth, textFormat).ToSize()
                                        If textSize.Height > bounds.Height Then Exit For
                                        stringWidth = iWidth
                                    Next
                                    stringRect = New Rectangle(bounds.Location, New Size(stringWidth, bounds.Height))
                                    imageRect = New Rectangle(New Point(bounds.X + stringRect.Width, bounds.Y), New Size(bounds.Width - stringRect.Width, bounds.Height))
                                ElseIf totalImageWidth > bounds.Width Then
                                    ' The text gets bounds minus the image width, so the image
                                    ' column ends up exactly as wide as the image.
                                    stringRect = New Rectangle(New Point(bounds.X, bounds.Y), New Size(bounds.Width - imageSize.Width, bounds.Height))
                                    imageRect = New Rectangle(New Point(bounds.X + stringRect.Width, bounds.Y), New Size(bounds.Width - stringRect.Width, bounds.Height))
                                Else 'Layout the text and then the image to fit whatever space remains.
                                    stringRect = New Rectangle(bounds.Location, New Size(textSize.Width + ((bounds.Width - totalImageWidth) >> 1), bounds.Height))
                                    imageRect = New Rectangle(New Point(stringRect.X + stringRect.Width, bounds.Y), New Size(bounds.Width - stringRect.Width, bounds.Height))
                                End If

                                'if there is no space for the image, then do not draw it.
                                If imageRect.Height = 0 Then
                                    imageRect = Rectangle.Empty
                                End If
                            End If
                    End Select

                    ' StretchImage scales the image to the whole of bounds and ignores imageRect.
                    ' Otherwise PaintImage aligns the image at its natural size inside imageRect
                    ' and clips it there; an Empty imageRect gives an empty clip, so the image is
                    ' not visible.
                    If backImage IsNot Nothing Then
                        If Me._StretchImage Then
                            G.DrawImage(backImage, bounds)
                        Else
                            PaintImage(G, imageRect, backImage, Me._ImageAlign, True, False)
                        End If
                    End If
                    ' Vertical text: the origin moves just past the bottom-right corner of
                    ' stringRect and drawing is turned 180 degrees. stringRect is then placed at
                    ' the new origin (0,0), so it covers its old area shifted one pixel to the
                    ' right.
                    If Me.Orientation = OrientationFlag.Vertical Then
                        G.TranslateTransform(stringRect.X + stringRect.Width + 1, stringRect.Y + stringRect.Height)
                        G.RotateTransform(180)
                        stringRect.Location = New Point
                        If useCompatibleTextRendering Then
                            Select Case text3DStyle
                                Case Graphics.Text3DDirection.None
                                Case Graphics.Text3DDirection.LowerRight
                                    ' In rotated space both axes are reversed, so an offset of
                                    ' -1,-1 lands one pixel right and down on screen. This keeps
                                    ' the LowerRight shadow looking the same as in horizontal
                                    ' mode.
                                    stringRect.Offset(-1, -1)
                                    G.DrawString([str], textFont, Graphics.BrushWhiteTransparent, stringRect, textFormat)
                                    stringRect.Offset(1, 1)
                                Case Graphics.Text3DDirection.UpperLeft
                                    stringRect.Offset(1, 1)
                                    G.DrawString([str], textFont, Graphics.BrushBlackTransparent, stringRect, textFormat)
                                    stringRect.Offset(-1, -1)
                            End Select
                        End If
                        G.DrawString([str], textFont, B, stringRect, textFormat)
                        ' ResetTransform clears the whole world transform of G, including any
                        ' transform the caller had set before this call.
                        G.ResetTransform()
                    Else
                        ' Horizontal text: the shadow is drawn first, one pixel off in the chosen
                        ' direction; the offset is then undone and the main text is drawn on top.
                        ' Shadows are drawn only when useCompatibleTextRendering is True.
                        If useCompatibleTextRendering Then
                            Select Case text3DStyle
                                Case Graphics.Text3DDirection.None
                                Case Graphics.Text3DDirection.LowerRight
                                    stringRect.Offset(1, 1)
                                    G.DrawString([str], textFont, Graphics.BrushWhiteTransparent, stringRect, textFormat)
                                    stringRect.Offset(-1, -1)
                                Case Graphics.Text3DDirection.UpperLeft
                                    stringRect.Offset(-1, -1)
                                    G.DrawString([str], textFont, Graphics.BrushBlackTransparent, stringRect, textFormat)
                                    stringRect.Offset(1, 1)
                            End Select
                        End If
                        G.DrawString([str], textFont, B, stringRect, textFormat)
                    End If
                End Using
            End Sub
		End Class
	End Class
End Namespace
