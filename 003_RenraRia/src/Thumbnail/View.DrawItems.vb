Namespace Thumbnail
Partial Public Class View : Implements IDisposable, RenraRia.Initialization.Initable, RenraRia.Localization.ILocalizationResource

#Region "Framework"

#End Region

#Region "ListView Events"

    ' Support für DrawMode = OwnerDrawFixed & View = LargeIcon; Thumbs selbst im ImageList vorhalten und beim Drawing auch selbst zeichnen
    Private Function GetRoundedCorners(ByVal rect As Rectangle) As System.Drawing.Drawing2D.GraphicsPath

        ' Lists twelve outline points clockwise, starting on the top edge one pixel in from each
        ' corner, so every corner becomes a one-pixel step instead of a right angle; for rect
        ' (0,0,10,10) the points run
        ' (1,0),(9,0),(9,1),(10,1),(10,9),(9,9),(9,10),(1,10),(1,9),(0,9),(0,1),(1,1).
        Dim ptsF As Point() = New Point(11) {}
        ptsF(0).X = rect.X + 1 : ptsF(0).Y = rect.Y
        ptsF(1).X = rect.Right - 1 : ptsF(1).Y = ptsF(0).Y
        ptsF(2).X = ptsF(1).X : ptsF(2).Y = ptsF(1).Y + 1
        ptsF(3).X = ptsF(2).X + 1 : ptsF(3).Y = ptsF(2).Y
        ptsF(4).X = ptsF(3).X : ptsF(4).Y = rect.Bottom - 1
        ptsF(5).X = ptsF(1).X : ptsF(5).Y = ptsF(4).Y
        ptsF(6).X = ptsF(5).X : ptsF(6).Y = ptsF(5).Y + 1
        ptsF(7).X = ptsF(0).X : ptsF(7).Y = ptsF(6).Y
        ptsF(8).X = ptsF(7).X : ptsF(8).Y = ptsF(4).Y
        ptsF(9).X = ptsF(0).X - 1 : ptsF(9).Y = ptsF(8).Y
        ptsF(10).X = ptsF(9).X : ptsF(10).Y = ptsF(3).Y
        ptsF(11).X = ptsF(8).X : ptsF(11).Y = ptsF(2).Y

        ' GraphicsPath needs one type byte per point; value 1 is PathPointType.Line, so the
        ' outline is made only of straight segments between consecutive points.
        Dim types(ptsF.GetUpperBound(0)) As Byte
        For inti As Integer = 0 To types.GetUpperBound(0)
            types(inti) = 1
        Next

        Return New System.Drawing.Drawing2D.GraphicsPath(ptsF, types)
    End Function

    ''' <summary>
    ''' Owner-draws one cell of the file list: the name column gets the thumbnail plus text beside
    ''' it, other columns get text only. Afterwards, the focused item is synced into the stored
    ''' focus slot.
    ''' </summary>
    Private Sub ListView_DrawSubItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawListViewSubItemEventArgs) Handles mv_FileView.DrawSubItem
        With DirectCast(sender, ListView)
            Try
                ' A state of 0 means no state flags at all; returning here draws nothing for the
                ' cell and also skips the focus sync at the end of the method.
                Select Case e.ItemState
                    Case 0 : Return
                End Select

                Dim crItem As Rectangle = e.Bounds
                ' Only the column named "Column_Name" draws a thumbnail; for any other column the
                ' text fills the whole e.Bounds.
                Select Case .Columns(e.ColumnIndex).Name
                    Case "Column_Name"
                        crItem.Width = .Columns(e.ColumnIndex).Width
                        Try
                            Dim img As Rectangle
                            Try
                                ' With no ImageList assigned, reading ImageSize throws
                                ' NullReferenceException, and the catch falls back to an 80x80
                                ' thumbnail.
                                Dim sz As Size = e.Item.ImageList.ImageSize
                                img = New Rectangle(crItem.X, crItem.Y, sz.Width, sz.Height)
                            Catch ex2 As NullReferenceException
                                img = New Rectangle(crItem.X, crItem.Y, 80, 80)
                            End Try
                            ' Clamps the thumbnail so it never overflows a narrow name column.
                            If img.Width > crItem.Width Then img.Width = crItem.Width
                            ' Any failure while drawing the thumb, including a Tag that is not a
                            ' PictureInfo, is swallowed before the two lines below run, so the
                            ' text then keeps the full column rectangle.
                            DrawThumb(e.Graphics, img, DirectCast(e.Item.Tag, PictureInfo), e.ItemIndex)
                            ' Moves the text box right of the thumb; e.g. column 200, thumb 80,
                            ' padding 4 gives X += 84 and Width = 200 - 88 = 112.
                            crItem.X += img.Width + mv_ThumbPadding
                            crItem.Width -= (img.Width + (mv_ThumbPadding * 2))
                        Catch ex As Exception
                        End Try
                End Select
                ' NoPrefix keeps "&" in file names literal instead of turning it into an
                ' underlined mnemonic.
                Dim flags As TextFormatFlags = TextFormatFlags.NoPrefix 'siehe: Non breaking & trailing space problems http://stackoverflow.com/questions/12012893/listview-and-padding-extra-space-on-left-of-leading-text-in-listviewitem
                flags = flags Or TextFormatFlags.VerticalCenter Or TextFormatFlags.WordBreak Or TextFormatFlags.WordEllipsis Or
                    TextFormatFlags.PreserveGraphicsClipping Or TextFormatFlags.PreserveGraphicsTranslateTransform
                ' Maps the column's own alignment to the matching TextRenderer flag, so text
                ' follows the column header setting.
                Select Case .Columns(e.ColumnIndex).TextAlign
                    Case HorizontalAlignment.Center : flags = flags Or TextFormatFlags.HorizontalCenter
                    Case HorizontalAlignment.Left : flags = flags Or TextFormatFlags.Left
                    Case HorizontalAlignment.Right : flags = flags Or TextFormatFlags.Right
                End Select

                Try
                    ' Select Case True takes the first true branch, so a focused item is drawn in
                    ' black even when it is also selected.
                    Select Case True
                        Case e.Item.Focused
                            ' The subitem is looked up by the column's name; if no subitem has
                            ' that name, the lookup yields Nothing, the exception is swallowed and
                            ' the cell stays without text.
                            DrawText(e.Graphics, crItem, e.Item.SubItems(.Columns(e.ColumnIndex).Name).Text,
                                     flags, e.Item.Font, Color.Black)
                        Case e.Item.Selected
                            DrawText(e.Graphics, crItem, e.Item.SubItems(.Columns(e.ColumnIndex).Name).Text,
                                     flags, e.Item.Font, SystemColors.HighlightText)
                        Case Else
                            DrawText(e.Graphics, crItem, e.Item.SubItems(.Columns(e.ColumnIndex).Name).Text,
                                     flags, e.Item.Font, e.Item.ForeColor)
                    End Select
                Catch
                End Try

            Finally
            End Try

            ' Runs on every cell repaint of the focused item, but acts only when the item's Name
            ' differs from the stored focus path, which relies on Name holding the file's full
            ' path.
            If e.Item.Focused Then
                If mv_oEventParamPicInfo(0) Is Nothing OrElse
                   e.Item.Name <> mv_oEventParamPicInfo(0).FileInfo.FullName Then
                    ClearFocus()
                    SwitchPicInfoMetadataParam(DirectCast(e.Item.Tag, PictureInfo))
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Paints one thumbnail cell at r: background by file type, the scaled image centred, then
    ''' extension, pixel size, metadata LEDs, sound and 3D marks. Portrait images get their labels
    ''' rotated along the left edge.
    ''' </summary>
    Private Sub DrawThumb(ByVal g As Graphics, ByVal r As Rectangle, ByVal ThumbInfo As PictureInfo, ByVal idx As Integer)
        ' Static locals persist between calls; the glyph size of "1" is measured once and
        ' remeasured only when the font is replaced below.
        Static FontSize As SizeF = g.MeasureString("1", mv_Font)
        ' Remembers the last cell width so the font is rebuilt only when the thumbnail size
        ' changes.
        Static oldRect As Rectangle = Rectangle.Empty

        Dim SearchResultIndex As Integer

        Try
            ' A missing PictureInfo is shown as a solid red cell, and nothing else is drawn.
            If ThumbInfo Is Nothing Then
                g.FillRectangle(Brushes.Red, r) : Return
            End If
            If oldRect.Width <> r.Width Then
                oldRect = r
                ' Label font height in pixels is one twelfth of the cell width, e.g. 96 px wide
                ' gives 8 px; the old font is disposed before being replaced.
                Dim sz As Single = CSng(r.Width / 12)
                If mv_Font.Size <> sz Then
                    mv_Font.Dispose() : mv_Font = New Font("Arial", sz, FontStyle.Bold, GraphicsUnit.Pixel)
                    FontSize = g.MeasureString("1", mv_Font)
                End If
            End If

            With ThumbInfo
                ' Extension is lower-cased before matching the search patterns; an unmatched
                ' extension longer than four characters (dot included) is retried cut to four, so
                ' ".jpeg" is tried as ".jpe".
                Dim ext As String = .FileInfo.Extension.ToLower
                SearchResultIndex = Array.FindIndex(mv_SearchPattern, Function(pattern As PatternInfo) pattern.Extension = ext)
                Select Case SearchResultIndex
                    Case -1
                        If ext.Length > 4 Then ext = ext.Substring(0, 4)
                        SearchResultIndex = Array.FindIndex(mv_SearchPattern, Function(pattern As PatternInfo) pattern.Extension = ext)
                End Select
                Dim r2 As Rectangle = r
                ' r2 sits at the origin because the translation below already moves drawing to r.
                r2.Location = Point.Empty
                Try
                    g.TranslateTransform(r.X, r.Y)
                    Select Case SearchResultIndex
                        Case -1
                            ' Unmatched types use brush index 7; matched types use the pattern
                            ' index offset by mv_ThumbEnum.
                            g.FillRectangle(mv_Brushes(7), r2)
                        Case Else
                            g.FillRectangle(mv_Brushes((SearchResultIndex + mv_ThumbEnum)), 0, 0, r.Width, r.Height)
                    End Select
                Finally
                    ' Clears the entire world transform, so the drawing that follows uses absolute
                    ' coordinates again.
                    g.ResetTransform()
                End Try

                Try
                    ' ratio stays 1 when there is no image, which sends the labels to the
                    ' unrotated landscape branch.
                    Dim DBThumb As DBThumbInfo = .DBThumb, ratio As Double = 1

                    If Not .DBThumb.Image Is Nothing Then
                        ratio = DBThumb.Image.Width / DBThumb.Image.Height

                        ' add is twice the padding (shift by one), leaving padding on both sides
                        ' of the image.
                        Dim r3 As New Rectangle, add As Integer = mv_ThumbPadding << 1
                        ' Both branches size against r.Width, fitting the longer image side to the
                        ' cell; e.g. width 100, padding 5, image 400x300: ratio 1.333, r3 = 90 x
                        ' CInt(67.5) = 90 x 68.
                        If ratio >= 1 Then
                            r3.Width = r.Width - add
                            r3.Height = CInt((r.Width - add) / ratio)
                        Else
                            r3.Width = CInt((r.Width - add) * ratio)
                            r3.Height = r.Width - add
                        End If
                        'proportionale Ausrichtung
                        r3.X = r.X + (r.Width - r3.Width >> 1)
                        ' In VB the shift binds looser than subtraction, so this is (r.Height -
                        ' r3.Height) >> 1; with height 100 and r3 68 the image starts 16 px down.
                        r3.Y = r.Y + (r.Height - r3.Height >> 1)

                        g.DrawImage(DBThumb.Image, r3)
                    End If

                    ' Extension without its dot, upper-cased; an empty extension throws here, and
                    ' the catch then skips all labels and LEDs.
                    Dim extPrint As String = .FileInfo.Extension.Substring(1).ToUpper
                    Dim size As String = Nothing
                    Dim sz2 As SizeF
                    ' The "W x H" label is only built when a positive width is known; otherwise
                    ' size stays Nothing and sz2 stays zero.
                    If Not .DBThumb.Width <= 0 Then
                        size = .DBThumb.Width & " x " & .DBThumb.Height
                        sz2 = g.MeasureString(size, mv_Font)
                    End If

                    ' Portrait: the origin moves to the cell's bottom-left and rotates 270°, so
                    ' local x runs up the cell and local y runs right; the labels then read bottom
                    ' to top.
                    If ratio < 1 Then
                        Try
                            g.TranslateTransform(r.X, r.Y + r.Height - 1)
                            g.RotateTransform(270)
                            ' Each label is drawn twice, first in black shifted one pixel, then in
                            ' brush 0, giving a drop shadow.
                            g.DrawString(extPrint, mv_Font, Brushes.Black,
                                         mv_ThumbPadding, mv_ThumbPadding + 1)
                            g.DrawString(extPrint, mv_Font, mv_Brushes(0),
                                         mv_ThumbPadding + 1, mv_ThumbPadding)

                            If Not size Is Nothing Then
                                g.DrawString(size, mv_Font, Brushes.Black,
                                         r.Width - sz2.Width - mv_ThumbPadding, mv_ThumbPadding + 1)
                                g.DrawString(size, mv_Font, mv_Brushes(0),
                                         r.Width + 1 - sz2.Width - mv_ThumbPadding, mv_ThumbPadding)
                            End If

                            ' LEDs take slots 0 to 3 along the edge; the XMP slot shows a filled
                            ' LED for embedded XMP, or a hollow one with only the outline when
                            ' just a sidecar exists.
                            If .DBThumb.HasExif Then DrawLED(g, 1, r.Width, 0, r.Width, LedColor.Exif, Pens.Yellow)
                            If .DBThumb.HasIPTC Then DrawLED(g, 1, r.Width, 1, r.Width, LedColor.IPTC, Pens.DeepSkyBlue)
                            If .DBThumb.HasXMP Then
                                DrawLED(g, 1, r.Width, 2, r.Width, LedColor.XMP, Pens.DarkCyan)
                            ElseIf .DBThumb.HasXMPSideCar Then
                                DrawLED(g, 1, r.Width, 2, r.Width, Brushes.Transparent, Pens.DarkCyan)
                            End If
                            If .DBThumb.HasICC Then
                                DrawLED(g, 1, r.Width, 3, r.Width, LedColor.ICC, Pens.Red)
                            End If

                            If Not .SoundFile Is Nothing Then
                                Using fo As New Font("Arial", mv_Font.Size)
                                    ' Width of the "1" glyph is added so the note sign stays left
                                    ' of the 3D mark in the same corner.
                                    Dim sz3 As SizeF = g.MeasureString("♪", fo)
                                    sz3.Width += FontSize.Width
                                    g.DrawString("♫", fo, Brushes.Black,
                                         r.Width - sz3.Width - mv_ThumbPadding, r.Height - sz3.Height - CSng(1) + 1)
                                    g.DrawString("♫", fo, mv_Brushes(0),
                                         r.Width - sz3.Width + 1 - mv_ThumbPadding, r.Height - sz3.Height - CSng(1))
                                End Using
                            End If
                            If .DBThumb.Is3D Then
                                g.DrawString("1", mv_Font, RenraRia.Dialog.Routinen.Graphics.BrushWhiteTransparent, r.Width - FontSize.Width - mv_ThumbPadding, r.Height - FontSize.Height - CSng(1) + 1)
                                g.DrawString("1", mv_Font, Brushes.DarkSlateGray, r.Width - FontSize.Width + 1 - mv_ThumbPadding, r.Height - FontSize.Height - CSng(1))
                            End If

                            g.ResetTransform()
                        Catch ex3 As Exception
                        End Try
                    Else
                        Try
                            g.TranslateTransform(r.X, r.Y)
                            ' A zero rotation keeps the landscape branch shaped like the portrait
                            ' one without changing anything.
                            g.RotateTransform(0)
                            g.DrawString(extPrint, mv_Font, Brushes.Black,
                                         mv_ThumbPadding + 1, mv_ThumbPadding + 1)
                            g.DrawString(extPrint, mv_Font, mv_Brushes(0),
                                         mv_ThumbPadding, mv_ThumbPadding)

                            g.DrawString(size, mv_Font, Brushes.Black,
                                         r.Width - sz2.Width + 1 - mv_ThumbPadding, mv_ThumbPadding + 1)
                            g.DrawString(size, mv_Font, mv_Brushes(0),
                                         r.Width - sz2.Width - mv_ThumbPadding, mv_ThumbPadding)

                            ' Unrotated, the LEDs line up along the bottom edge from the left, at
                            ' the height given by the second argument.
                            If .DBThumb.HasExif Then DrawLED(g, 0, r.Height, 0, r.Width, LedColor.Exif, Pens.Yellow)
                            If .DBThumb.HasIPTC Then DrawLED(g, 0, r.Height, 1, r.Width, LedColor.IPTC, Pens.DeepSkyBlue)
                            If .DBThumb.HasXMP Then
                                DrawLED(g, 0, r.Width, 2, r.Width, LedColor.XMP, Pens.DarkCyan)
                            ElseIf .DBThumb.HasXMPSideCar Then
                                DrawLED(g, 0, r.Width, 2, r.Width, Brushes.Transparent, Pens.DarkCyan)
                            End If
                            If .DBThumb.HasICC Then
                                DrawLED(g, 0, r.Width, 3, r.Width, LedColor.ICC, Pens.Red)
                            End If

                            If Not .SoundFile Is Nothing Then
                                Using fo As New Font("Arial", mv_Font.Size)
                                    Dim sz3 As SizeF = g.MeasureString("♪", fo)
                                    sz3.Width += FontSize.Width
                                    g.DrawString("♫", fo, Brushes.Black,
                                         r.Width - sz3.Width + 1 - mv_ThumbPadding, r.Height - sz3.Height - CSng(1) + 1)
                                    g.DrawString("♫", fo, mv_Brushes(0),
                                         r.Width - sz3.Width - mv_ThumbPadding, r.Height - sz3.Height - CSng(1))
                                End Using
                            End If
                            If .DBThumb.Is3D Then
                                g.DrawString("1", mv_Font, RenraRia.Dialog.Routinen.Graphics.BrushWhiteTransparent, r.Width - FontSize.Width + 1 - mv_ThumbPadding, r.Height - FontSize.Height - CSng(1) + 1)
                                g.DrawString("1", mv_Font, Brushes.DarkSlateGray, r.Width - FontSize.Width - mv_ThumbPadding, r.Height - FontSize.Height - CSng(1))
                            End If

                            g.ResetTransform()
                        Catch ex4 As Exception
                        End Try
                    End If
                Catch ex As Exception
                End Try
            End With
        Catch ex2 As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Draws one square metadata LED. The side is width \ 20 and slot y is placed 1.5 sides further
    ''' along; the parameter x is the far edge and is used as the vertical coordinate.
    ''' </summary>
    Private Sub DrawLED(g As System.Drawing.Graphics, ByVal offsetX As Integer, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal led As LedColor, ByVal pen As System.Drawing.Pen)
        ' E.g. width 100 gives side 5; with padding 4, slot 2 and offsetX 1, the LED starts at
        ' 1+4+15=20, at 100-4-5-1=90.
        Dim s As Integer = width \ 20
        offsetX += mv_ThumbPadding + CInt(s * 1.5 * y)
        x -= mv_ThumbPadding + s + 1
        ' The LedColor value serves directly as an index into mv_Brushes.
        g.FillRectangle(mv_Brushes(led), offsetX, x, s, s)
        g.DrawRectangle(pen, offsetX, x, s, s)
    End Sub

    ''' <summary>
    ''' Same layout as the LedColor overload, but with a caller-supplied fill, used for the hollow
    ''' sidecar LED.
    ''' </summary>
    Private Sub DrawLED(g As System.Drawing.Graphics, ByVal offsetX As Integer, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal brush As System.Drawing.Brush, ByVal pen As System.Drawing.Pen)
        Dim s As Integer = width \ 20
        offsetX += mv_ThumbPadding + CInt(s * 1.5 * y)
        x -= mv_ThumbPadding + s + 1
        g.FillRectangle(brush, offsetX, x, s, s)
        g.DrawRectangle(pen, offsetX, x, s, s)
    End Sub

    ''' <summary>
    ''' Uses GDI TextRenderer so the flags built in the cell handler apply, including word-break
    ''' ellipsis and the graphics clipping.
    ''' </summary>
    Private Sub DrawText(ByVal graphic As Graphics, ByVal rs As Rectangle, ByVal value As String, ByVal flags As TextFormatFlags, ByVal font As Font, ByVal color As Color)
        TextRenderer.DrawText(graphic, value, font, rs, color, flags)
    End Sub

    ''' <summary>
    ''' Two-line layout: item text above, remaining subitem texts joined below in gray, with the
    ''' pair centred vertically in r.
    ''' </summary>
    Private Sub DrawText(ByVal g As Graphics, ByVal r As Rectangle, ByVal l As ListViewItem)
        Using sf As New StringFormat
            Dim sz As SizeF = g.MeasureString(l.Text, l.Font, r.Size)
            Dim sz2 As SizeF

            ' The array holds Count - 2 entries, so exactly two subitems must match the skip list
            ' below for the loop to fill it without overrun.
            Dim s(l.SubItems.Count - 3) As String

            Dim i As Integer
            For Each subitem As ListViewItem.ListViewSubItem In l.SubItems
                Select Case subitem.Name
                    Case "Column_Name", String.Empty, l.Name : Continue For
                End Select

                s(i) = subitem.Text
                i += 1
            Next

            ' Joined with no separator, so the subitem texts run together.
            Dim str As String = String.Join(String.Empty, s)

            sz2 = g.MeasureString(str, l.Font, r.Size)
            ' Vertical offset is (r.Height - h1 - h2) >> 1; e.g. 100, 20 and 30 give 25, centring
            ' both lines together.
            Dim rc As New Rectangle(r.X, r.Y + (r.Height - CInt(sz.Height) - CInt(sz2.Height) >> 1), r.Width, CInt(sz.Height))
            If l.Selected AndAlso Not l.Focused Then
                g.DrawString(l.Text, l.Font, SystemBrushes.HighlightText, rc, sf)
                rc.Y += CInt(sz.Height)
                rc.Height = CInt(sz2.Height)
                g.DrawString(str, l.Font, SystemBrushes.HighlightText, rc, sf)
            Else : g.DrawString(l.Text, l.Font, Brushes.Black, rc, sf)
                rc.Y += CInt(sz.Height)
                rc.Height = CInt(sz2.Height)
                g.DrawString(str, l.Font, Brushes.Gray, rc, sf)
            End If
        End Using
    End Sub

#End Region

#Region "ListView subs&funcs"

#Region "sync. ListView SelectionChanged and mv_FocusedItem"

    ''' <summary>
    ''' Returns the focused file and, through the out parameter, its PictureInfo; both are Nothing
    ''' when nothing holds focus.
    ''' </summary>
    Public Function GetFileFocus(<Runtime.InteropServices.Out()> Optional ByRef fi As PictureInfo = Nothing) As RenraRia.File.FileInfo
        fi = mv_oEventParamPicInfo(0)
        If fi Is Nothing Then Return Nothing
        Return fi.FileInfo
    End Function

    ''' <summary>
    ''' Sucht in Fileview.Listviewitems nach FileInfo.FullName, wenn gef. -> FileView.SelectedIndeces.Add(ListviewItem.Index)
    ''' </summary>
    Public Function SetFileFocus(ByVal fi As String,
                                 Optional ByVal reinit As Boolean = False,
                                 Optional ByVal selected As Boolean = False) As Boolean

        ' Locates the path in _ListViewItems, and the index is then applied to mv_FileView.Items,
        ' so both must keep the same order.
        Dim comparer As New KeyComparer(fi)
        Dim idx = _ListViewItems.FindIndex(AddressOf comparer.CompareKey)
        RefreshFocusState()

        Try
            ' When the path is already focused, nothing is redrawn; focus is only cleared if the
            ' file has left the list. A NullReferenceException from a missing FileInfo falls
            ' through to the full refocus.
            If mv_oEventParamPicInfo(0) IsNot Nothing AndAlso
              mv_oEventParamPicInfo(0).FileInfo.FullName = fi Then
                If idx = -1 Then
                    ClearFocus()
                    Return False
                End If
                Return True
            End If
        Catch ex As NullReferenceException : End Try

        ClearFocus()
        If idx = -1 Then Return False
        mv_FileView.Items(idx).Focused = True
        If selected Then
            Try
                ' Both flags suppress this view's own focus and selection handlers while the
                ' selection is rebuilt; Finally lowers them even if the change throws.
                _NoFocusAction = True : _NoSelectionAction = True
                mv_FileView.SelectedIndices.Clear() : mv_FileView.SelectedIndices.Add(mv_FileView.Items(idx).Index)
            Finally
                _NoFocusAction = False : _NoSelectionAction = False
            End Try
            ' Marks the selection change for the next event dispatch, since the suppressed
            ' handlers did not record it.
            mv_bEvents(4) = True
        End If

        ' With reinit the metadata parameters are switched to the newly focused file right away
        ' instead of waiting for the next repaint.
        If reinit Then SwitchPicInfoMetadataParam(TryCast(mv_FileView.Items(idx).Tag, PictureInfo))
        mv_EventMonitor(True, String.Empty)
        ' Scrolls the list so the focused item is on screen.
        mv_FileView.EnsureVisible(idx)
        Return True
    End Function

    ''' <summary>
    ''' Drops the current focus. When a file was focused, it unfocuses the list item, sets event
    ''' flag 1 and keeps that file in slot 1 as the previous focus.
    ''' </summary>
    Private Sub ClearFocus(Optional ByVal b As Boolean = False)
        Dim str As String = Nothing
        If mv_oEventParamPicInfo(0) IsNot Nothing Then str = mv_oEventParamPicInfo(0).FileInfo.FullName
        If str IsNot Nothing Then
            If mv_FileView.FocusedItem IsNot Nothing Then mv_FileView.FocusedItem.Focused = False
            mv_bEvents(1) = True
            mv_oEventParamPicInfo(1) = mv_oEventParamPicInfo(0)
        End If
        ' Slot 0 is cleared even when it was already empty, so callers can rely on it being
        ' Nothing afterwards.
        mv_oEventParamPicInfo(0) = Nothing
        ' Passing True fires the event monitor immediately, so the flags just set are dispatched.
        If b Then mv_EventMonitor(True, String.Empty)
    End Sub

#End Region

#End Region

End Class
End Namespace
