' Paints tool strip and menu items with glass-style backgrounds and leaves everything else to the
' ToolStripProfessionalRenderer base. The button, drop-down button and split-button painters share
' one pair of cached face and border paths. ComputeBorderAndFace rebuilds that pair whenever the
' item size differs from the last one, so each of those painters calls it before drawing the
' paths. The Skin.Skin.SkinStyle setting chooses between Vista and Windows 8 bar drawing in some
' painters and turns on the custom down arrow. The checked-state colour is the one setting exposed
' through RenderProperties; it is loaded from and saved to an INI section under a key prefixed
' with the renderer's Name.
Imports System.Drawing.Drawing2D
Imports RenraRia.Dialog.Routinen.Drawing.FacePath
Imports RenraRia.Dialog.Routinen.Graphics

Namespace RenraRia.ToolStripRenderer
    ''' <summary>
    ''' Extended ToolStripRenderer
    ''' </summary>
    <DebuggerStepThrough()> _
    Public Class Vista
        Inherits ToolStripProfessionalRenderer
        Implements RenderProperties

#Region "New and Declarations"

        ''' <summary>
        ''' Prefix for the INI key used by LoadProperties and SaveProperties.
        ''' </summary>
        Private _Name As String = ""

        ''' <summary>
        ''' Fill colour for checked buttons, checked menu marks and checked menu images; Gold is
        ''' also the value that loading and resetting fall back to.
        ''' </summary>
        Private _BackColorCheckedButton As Color = Color.Gold

        Private Shared _HighlightColor As Color = Color.FromArgb(128, Color.White)
        ''' <summary>
        ''' Fill colour for hovered buttons, hovered split and drop-down buttons, and highlighted
        ''' menu items.
        ''' </summary>
        Private _BackColorHover As Color = Color.LightSkyBlue
        ''' <summary>
        ''' Cached paths shared by every item this renderer paints; they match only the size stored
        ''' in _CacheButtonRectangle.
        ''' </summary>
        Private _CacheButtonFace As GraphicsPath = Nothing
        Private _CacheButtonBorder As GraphicsPath = Nothing

        ''' <summary>
        ''' Its Size is the cache key for the two paths; its Location stays at 0,0 because only Size
        ''' is ever assigned.
        ''' </summary>
        Private _CacheButtonRectangle As Rectangle = Rectangle.Empty
        ''' <summary>
        ''' Its width and height centre the arrow in DrawArrow and in the split button; it is passed
        ''' to CalculateArrow when the renderer is built.
        ''' </summary>
        Private _ArrowRect As Rectangle
        ''' <summary>
        ''' Arrow shape, filled by DrawArrow and by the split-button painter after they translate
        ''' the Graphics to the arrow's position.
        ''' </summary>
        Private _ArrowDown As GraphicsPath

        ''' <summary>
        ''' Builds the arrow path once per renderer; Name keeps its field default.
        ''' </summary>
        Public Sub New()

            MyBase.New()

            ' Retrieve down arrow.
            _ArrowDown = FaceRoutinen.CalculateArrow(_ArrowRect)
            ' Store dropdown dimensions.

        End Sub

        ''' <summary>
        ''' Same as the parameterless constructor, and also sets the name that prefixes the INI key.
        ''' </summary>
        Public Sub New(rendererName As String)

            MyBase.New()

            ' Retrieve down arrow.
            _ArrowDown = FaceRoutinen.CalculateArrow(_ArrowRect)
            ' Store dropdown dimensions.

            _Name = rendererName
        End Sub

#End Region

        ''' <summary>
        ''' Rebuilds the cached face and border paths only when itemSize differs from the cached
        ''' size, so items of one size reuse them and alternating sizes rebuild on each call. The
        ''' face is shifted by (1,1) from the border: a 24x22 item gives a border path for
        ''' (0,0,24,22) and a face path for (1,1,24,22).
        ''' </summary>
        Private Sub ComputeBorderAndFace(itemSize As Size)

            If (Not itemSize.Equals(_CacheButtonRectangle.Size)) Then
                ' Update size.
                _CacheButtonRectangle.Size = itemSize

                ' Dispose of previous instance.
                If (_CacheButtonFace IsNot Nothing) Then
                    ' Disposal errors are swallowed so that a failed Dispose still lets the new
                    ' path be built.
                    Try
                        _CacheButtonFace.Dispose()
                    Catch
                    End Try
                End If
                ' A copy, so the offset does not move the cached rectangle that the border path
                ' uses.
                Dim rect As Rectangle = _CacheButtonRectangle
                rect.Offset(1, 1)
                ' Create new instance.
                _CacheButtonFace = FaceRoutinen.CalculateStandardFacePath(rect)

                ' Dispose of previous instance.
                If (_CacheButtonBorder IsNot Nothing) Then
                    Try
                        _CacheButtonBorder.Dispose()
                    Catch
                    End Try
                End If
                ' Create new instance.
                _CacheButtonBorder = FaceRoutinen.CalculateStandardFacePath(_CacheButtonRectangle)
            End If
        End Sub

        ' Paint button background.
        Protected Overrides Sub OnRenderButtonBackground(e As ToolStripItemRenderEventArgs)
            ' Must run before any use of the cached paths below.
            ComputeBorderAndFace(e.Item.Size)

            ' Cast to ToolStripButton.
            If TypeOf e.Item Is ToolStripButton Then
                ' Branch order sets precedence: hover beats checked, checked beats a custom
                ' BackColor, and a button with the default Control colour gets only the faint
                ' border.
                Dim btn As ToolStripButton = CType(e.Item, ToolStripButton)

                ' Determine selection state.
                If btn.Selected Then
                    ' Draw selected state.
                    DrawGlassBarLight(_CacheButtonFace, _BackColorHover, e.Graphics)
                    e.Graphics.DrawPath(SystemPens.Highlight, _CacheButtonBorder)
                ElseIf btn.Checked Then
                    ' Draw selected state.
                    DrawGlassBarLight(_CacheButtonFace, _BackColorCheckedButton, e.Graphics)
                    e.Graphics.DrawPath(SystemPens.Highlight, _CacheButtonBorder)
                ElseIf (btn.BackColor <> SystemColors.Control) Then
                    ' Unknown skin styles fall back to the Vista bar.
                    Select Case Skin.Skin.SkinStyle
                        Case Skin.Skin.SkinStyleMember.Vista
                            DrawVistaBar(_CacheButtonFace, e.Graphics, BarType.UserDefined, btn.BackColor)
                        Case Skin.Skin.SkinStyleMember.Windows8
                            DrawWin8Bar(_CacheButtonFace, e.Graphics, BarType.UserDefined, btn.BackColor)
                        Case Else
                            DrawVistaBar(_CacheButtonFace, e.Graphics, BarType.UserDefined, btn.BackColor)
                    End Select

                    ' Perform border rendering.
                    Using borderPen As New Pen(Color.FromArgb(32, Color.Black))
                        ' Black at alpha 32 gives a faint outline, in place of the highlight pen
                        ' used for the hover and checked states.
                        e.Graphics.DrawPath(borderPen, _CacheButtonBorder)
                    End Using
                Else
                    ' Perform border rendering.
                    Using borderPen As New Pen(Color.FromArgb(32, Color.Black))
                        e.Graphics.DrawPath(borderPen, _CacheButtonBorder)
                    End Using
                End If
            Else
                ' Default behaviour.
                MyBase.OnRenderButtonBackground(e)
            End If
        End Sub

        Protected Overrides Sub OnRenderItemBackground(e As ToolStripItemRenderEventArgs)
            MyBase.OnRenderItemBackground(e)
        End Sub

        ' Paint check background.
        Protected Overrides Sub OnRenderItemCheck(e As ToolStripItemImageRenderEventArgs)
            ' Only menu items get a custom check mark; other items draw no check because the base
            ' is not called.
            Dim item As ToolStripMenuItem = TryCast(e.Item, ToolStripMenuItem)

            If item IsNot Nothing Then
                ' Align rectangle to 16x16 pixels.
                Dim check_rect As Rectangle = e.ImageRectangle

                ' Taller image areas are shrunk to 16x16 and centred vertically, so Y 2 with
                ' height 20 becomes Y 2 + (4 >> 1) = 4. Areas 16 or shorter are used as they are.
                If check_rect.Size.Height > 16 Then
                    check_rect.Y = check_rect.Y + ((check_rect.Height - 16) >> 1)
                    check_rect.Size = New Size(16, 16)
                End If
                If item.Checked Then
                    ' Enabled and disabled checked items are drawn alike, as an ellipse filled
                    ' with the checked colour and outlined with the HotTrack pen.
                    If item.Enabled Then

                        ' Draw selected state.
                        Using circlepath As New GraphicsPath()
                            circlepath.AddEllipse(check_rect)
                            e.Graphics.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
                            DrawGlassBarLight(circlepath, _BackColorCheckedButton, e.Graphics)
                            e.Graphics.DrawPath(SystemPens.HotTrack, circlepath)
                        End Using
                    Else
                        ' Draw selected state.
                        Using circlepath As New GraphicsPath()
                            circlepath.AddEllipse(check_rect)
                            e.Graphics.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
                            DrawGlassBarLight(circlepath, _BackColorCheckedButton, e.Graphics)
                            e.Graphics.DrawPath(SystemPens.HotTrack, circlepath)
                        End Using
                    End If
                Else
                    ' Draw unchecked state.
                    Using circlepath As New GraphicsPath()
                        ' Unchecked items show only an empty circle outline.
                        circlepath.AddEllipse(check_rect)
                        e.Graphics.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
                        e.Graphics.DrawPath(SystemPens.HotTrack, circlepath)
                    End Using
                End If
            End If
        End Sub

        ' Paint menuitem background.
        Protected Overrides Sub OnRenderMenuItemBackground(e As ToolStripItemRenderEventArgs)

            ' Unselected items keep the base look.
            If e.Item.Selected Then
                ' Default values.
                Dim selection_rect As New Rectangle(2, 0, e.Item.Width - 4, e.Item.Height)

                ' Determine selection properties.
                Dim selected As Boolean = e.Item.Selected
                Dim menuloc_topright As Boolean = False
                ' On a drop-down, the highlight depends on Enabled, so a hovered disabled entry
                ' gets no fill or border.
                If e.Item.IsOnDropDown Then
                    ' Overridden values.
                    selected = e.Item.Enabled
                    selection_rect = New Rectangle(2, 0, e.Item.Width - 4, e.Item.Height)
                ElseIf TypeOf e.Item Is ToolStripMenuItem Then
                    Dim mi As ToolStripMenuItem = CType(e.Item, ToolStripMenuItem)

                    If mi.DropDown IsNot Nothing AndAlso mi.DropDown.Visible Then
                        menuloc_topright = True
                    End If
                End If
                ' The fill is inset 2 pixels on each side, and the border is one pixel shorter
                ' because DrawRectangle covers width+1 by height+1 pixels. For example, a 150x22
                ' item gets a fill of (2,0,146,22) and a border spanning rows 0 to 21.
                If selected Then
                    ' Draw the filled in portion of the selection.
                    DrawGlassBarLight(selection_rect, _BackColorHover, e.Graphics)
                    ' Draw selection border.
                    e.Graphics.DrawRectangle(SystemPens.Highlight, New Rectangle(2, 0, e.Item.Width - 4, e.Item.Height - 1))
                ElseIf menuloc_topright Then
                    ' Calculate selection width.
                    Dim selection_width As Integer = e.Item.Width
                    ' Draw the filled in portion of the selection.
                    DrawGlassBarLight(New Rectangle(0, 0, selection_width, e.Item.Height), _BackColorHover, e.Graphics)
                    ' Draw selection border.
                    e.Graphics.DrawRectangle(SystemPens.Highlight, New Rectangle(0, 0, e.Item.Width - 1, e.Item.Height - 1))
                End If
            Else
                MyBase.OnRenderMenuItemBackground(e)
            End If
        End Sub

        ' Paint dropdown background if it is being hovered.
        Protected Overrides Sub OnRenderDropDownButtonBackground(e As ToolStripItemRenderEventArgs)
            ' Items of other types go straight to the base renderer.
            Dim item As ToolStripDropDownButton = TryCast(e.Item, ToolStripDropDownButton)

            If item IsNot Nothing Then
                Dim btn As ToolStripDropDownButton = CType(e.Item, ToolStripDropDownButton)

                ' Refreshes the cache before any branch runs, including the open-dropdown branch
                ' that hands off to the base.
                ComputeBorderAndFace(e.Item.Size)

                ' Determine selection state.
                If btn.DropDown.Visible Then
                    ' An open drop-down keeps the base pressed look instead of the glass hover.
                    MyBase.OnRenderDropDownButtonBackground(e)
                ElseIf btn.Selected Then
                    ' Draw selected state.
                    DrawGlassBarLight(_CacheButtonFace, _BackColorHover, e.Graphics)
                    e.Graphics.DrawPath(SystemPens.Highlight, _CacheButtonBorder)
                ElseIf (Not btn.BackColor.IsEmpty AndAlso btn.BackColor <> SystemColors.Control) Then
                    Select Case Skin.Skin.SkinStyle
                        Case Skin.Skin.SkinStyleMember.Vista
                            DrawVistaBar(_CacheButtonFace, e.Graphics, BarType.UserDefined, btn.BackColor)
                        Case Skin.Skin.SkinStyleMember.Windows8
                            DrawWin8Bar(_CacheButtonFace, e.Graphics, BarType.UserDefined, btn.BackColor)
                        ' Other skin styles get no fill here, only the faint border below.
                        Case Else
                    End Select

                    ' Perform border rendering.
                    Using borderPen As New Pen(Color.FromArgb(32, Color.Black))
                        e.Graphics.DrawPath(borderPen, _CacheButtonBorder)
                    End Using
                Else
                    ' Perform border rendering.
                    Using borderPen As New Pen(Color.FromArgb(32, Color.Black))
                        e.Graphics.DrawPath(borderPen, _CacheButtonBorder)
                    End Using
                End If
            Else
                MyBase.OnRenderDropDownButtonBackground(e)
            End If
        End Sub
        ' Paint arrow.
        Protected Overrides Sub OnRenderArrow(e As ToolStripArrowRenderEventArgs)

            ' Only the Windows 8 skin replaces the arrow, and only for downward arrows; every
            ' other case uses the base renderer.
            Select Case Skin.Skin.SkinStyle
                Case Skin.Skin.SkinStyleMember.Windows8
                    Select Case e.Direction
                        ' Draw down arrows.
                        Case ArrowDirection.Down
                            DrawArrow(e.ArrowRectangle, e.Graphics, e.ArrowColor)

                        Case Else
                            MyBase.OnRenderArrow(e)
                    End Select
                Case Else
                    MyBase.OnRenderArrow(e)
            End Select
        End Sub

        ' Draw dropdown arrow on button.
        Private Sub DrawArrow(bounds As Rectangle, g As Graphics, br As Color)

            ' Center arrow in bounds.
            Dim yOffs As Integer = (bounds.Height - _ArrowRect.Height) >> 1
            ' These offsets centre the arrow path in bounds. Because >> binds looser than -, the
            ' width difference is halved before X is added: X 40, width 12 and arrow width 6 give
            ' 40 + 3 = 43.
            Dim xOffs As Integer = (bounds.X + (bounds.Width - _ArrowRect.Width >> 1))

            ' Render arrow.
            Using br_brush As New SolidBrush(br)
                ' Saving the state lets Restore undo the clip and the translation even if FillPath
                ' throws.
                Dim gState As Drawing2D.GraphicsState = g.Save()
                Try
                    ' Clipping keeps the arrow from drawing outside bounds.
                    g.Clip = New Region(bounds)
                    g.TranslateTransform(xOffs, yOffs)
                    g.FillPath(br_brush, _ArrowDown)
                    g.TranslateTransform(-xOffs, -yOffs)
                Finally
                    g.Restore(gState)
                End Try
            End Using
        End Sub

        ' Paint splitbutton background.
        Protected Overrides Sub OnRenderSplitButtonBackground(e As ToolStripItemRenderEventArgs)
            ' Centres the arrow within the drop-down part at the right edge. For example, width
            ' 40, DropDownButtonWidth 11, a 5x3 arrow and height 22 give X = 40 - 12 + (6 >> 1) =
            ' 31 and Y = 19 >> 1 = 9. The direct casts require the item to be a
            ' ToolStripSplitButton.
            Dim split_btn_bounds As New Point(e.Item.Width - (CType(e.Item, ToolStripSplitButton).DropDownButtonWidth + 1) + ((CType(e.Item, ToolStripSplitButton).DropDownButtonWidth - _ArrowRect.Width) >> 1), ((e.Item.Height - _ArrowRect.Height) >> 1))
            Dim split_btn As ToolStripSplitButton = CType(e.Item, ToolStripSplitButton)

            ' Rebuilds the cached paths for this item's size before any state is drawn.
            ComputeBorderAndFace(e.Item.Size)

            ' Hover takes precedence over an open drop-down, and with the drop-down open the Vista
            ' pressed bar is used whatever the skin. Every state ends by filling the arrow path in
            ' the button's ForeColor.
            If split_btn.Selected Then
                ' Draw selected state.
                DrawGlassBarLight(_CacheButtonFace, _BackColorHover, e.Graphics)
                e.Graphics.DrawPath(SystemPens.Highlight, _CacheButtonBorder)

                ' Draw arrow.
                e.Graphics.TranslateTransform(split_btn_bounds.X, split_btn_bounds.Y)
                Using br As New SolidBrush(split_btn.ForeColor)
                    e.Graphics.FillPath(br, _ArrowDown)
                End Using
                e.Graphics.TranslateTransform(- split_btn_bounds.X, - split_btn_bounds.Y)
            ElseIf split_btn.DropDown.Visible Then
                ' Draw pressed state.
                DrawVistaBar(_CacheButtonFace, e.Graphics, BarType.Pressed, Nothing)
                e.Graphics.DrawPath(SystemPens.Highlight, _CacheButtonBorder)

                ' Draw arrow.
                e.Graphics.TranslateTransform(split_btn_bounds.X, split_btn_bounds.Y)
                Using br As New SolidBrush(split_btn.ForeColor)
                    e.Graphics.FillPath(br, _ArrowDown)
                End Using
                e.Graphics.TranslateTransform(- split_btn_bounds.X, - split_btn_bounds.Y)
            Else
                ' The idle state also uses the Vista bar whatever the skin, filled only for a
                ' non-default BackColor; the faint border and arrow are drawn either way.
                If (e.Item.BackColor <> SystemColors.Control) Then
                    ' Draw pressed state.
                    DrawVistaBar(_CacheButtonFace, e.Graphics, BarType.UserDefined, e.Item.BackColor)
                End If

                ' Perform border rendering.
                Using borderPen As New Pen(Color.FromArgb(32, Color.Black))
                    e.Graphics.DrawPath(borderPen, _CacheButtonBorder)
                End Using

                ' Draw arrow.
                e.Graphics.TranslateTransform(split_btn_bounds.X, split_btn_bounds.Y)
                Using br As New SolidBrush(split_btn.ForeColor)
                    e.Graphics.FillPath(br, _ArrowDown)
                End Using
                e.Graphics.TranslateTransform(- split_btn_bounds.X, - split_btn_bounds.Y)
            End If
        End Sub
        Protected Overrides Sub OnRenderItemImage(e As ToolStripItemImageRenderEventArgs)
            ' The base draws the image first, so for checked menu items the glass background below
            ' covers it and the image is drawn again on top.
            MyBase.OnRenderItemImage(e)
            Dim item As ToolStripMenuItem = TryCast(e.Item, ToolStripMenuItem)

            If item IsNot Nothing Then
                If (TryCast(e.Item, ToolStripMenuItem).Checked) Then
                    If TryCast(e.Item, ToolStripMenuItem).Enabled Then
                        ' The glass fill uses the checked colour over the whole image rectangle.
                        DrawGlassBarLight(e.ImageRectangle, _BackColorCheckedButton, e.Graphics)

                        e.Graphics.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
                        e.Graphics.DrawImage(e.Item.Image, e.ImageRectangle)
                    Else
                        DrawGlassBarLight(e.ImageRectangle, _BackColorCheckedButton, e.Graphics)
                        e.Graphics.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
                        ' Disabled checked items get a gray copy of the image; the cast requires
                        ' the image to be a Bitmap.
                        e.Graphics.DrawImage(ConvertBitmapColorToGray(CType(e.Item.Image, Bitmap)), e.ImageRectangle)
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Checked-state colour, saved and restored through the RenderProperties INI methods.
        ''' </summary>
        Public Property BackColorCheckedButton As Color Implements RenderProperties.BackColorCheckedButton
            Get
                Return _BackColorCheckedButton
            End Get
            Set(value As Color)
                _BackColorCheckedButton = value
            End Set
        End Property

        ''' <summary>
        ''' Setting it changes which INI key later Load and Save calls use.
        ''' </summary>
        Public Property Name As String Implements RenderProperties.Name
            Get
                Return _Name
            End Get
            Set(value As String)
                _Name = value
            End Set
        End Property

        Public Sub LoadProperties(ByVal ThemeStylesSection As INI.Section) Implements RenderProperties.LoadProperties

            Try
                ' The key is the renderer Name followed by _BackColorCheckedButton, and its value
                ' is read as a colour name.
                If ThemeStylesSection.KeyExists(_Name & "_BackColorCheckedButton") Then

                    _BackColorCheckedButton = Color.FromName(ThemeStylesSection.Item(_Name & "_BackColorCheckedButton").Value)
                Else

                    ' A missing key, or any exception while reading, sets the colour to Gold, the
                    ' same default that ResetProperties uses.
                    _BackColorCheckedButton = Color.Gold
                End If

            Catch
                _BackColorCheckedButton = Color.Gold
            End Try
        End Sub

        Public Sub ResetProperties() Implements RenderProperties.ResetProperties
            ' Goes through the property and uses the same Gold default as the field.
            BackColorCheckedButton = Color.Gold

        End Sub

        Public Sub SaveProperties(ThemeStylesSection As INI.Section) Implements RenderProperties.SaveProperties
            ' Writes Color.Name, the form that LoadProperties reads back with Color.FromName,
            ' under the same Name-prefixed key.
            ThemeStylesSection.Key(_Name & "_BackColorCheckedButton").Value = BackColorCheckedButton.Name
        End Sub


    End Class
End Namespace
