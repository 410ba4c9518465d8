' Adds drag-and-drop of text and dropped files to a TextBox, on top of WPDragDropBasics, whose
' shared fields hold the dragged selection, the drag state and the insertion-mark rectangle.
' OnMouseMove starts a drag once the mouse leaves the drag box: it renders the selected text into
' a drag image, stores the selection, and after DoDragDrop returns Move it removes the original
' text. While the mouse is over the control, DragAction auto-scrolls near the edges, draws a
' one-pixel insertion mark and chooses the drop effect. OnDragDrop inserts the text or file names
' at the mark, and it shifts the stored selection so that OnMouseMove removes the right span.
Imports System.Drawing.Imaging
Imports System.Windows.Forms

Namespace RenraRia.Dialog.Routinen.DragDropBasics

    <System.Diagnostics.DebuggerStepThrough()>
    Partial Public Class WPDragDropTextBox : Inherits WPDragDropBasics

        ''' <summary>
        ''' Height of the insertion mark drawn by DragAction, taken once from the font that the
        ''' control has at construction.
        ''' </summary>
        Private _CursorHeight As Integer = 0

        Sub New(ctl As System.Windows.Forms.TextBox)

            MyBase.New(ctl)
            ' Later font changes on the control do not update the mark height.
            _CursorHeight = ctl.Font.Height

        End Sub

        ''' <summary>
        ''' Inserts the dropped data at the character nearest the mouse and selects what was
        ''' inserted; every path, including refused drops, ends at Finish.
        ''' </summary>
        Protected Overrides Sub OnDragDrop(e As System.Windows.Forms.DragEventArgs)

            Dim charIndex As Integer
            Dim p As Point
            Dim Text As String
            Dim File As String()

            ' Get the mouse position
            p = _Control.PointToClient(New Point(e.X, e.Y))
            charIndex = GetCharIndexFromPosition(p)

            ' d is how far the mouse lies right of the left edge of the character under it, and w
            ' is half that character's width. Example: character at x=40, width 8, mouse at x=45
            ' gives d=5 > w=4, so the text goes after the character.
            Dim d As Integer = Math.Max(p.X - GetPositionFromCharIndex(charIndex).X, 0)
            Dim w As Integer = TextRenderer.MeasureText(CStr(GetCharFromPosition(p)), _Control.Font).Width >> 1

            ' Determine whether the caret is before or after the character positionned under the mouse.
            If d > w Then charIndex += 1

            ' _SelectionStart is above -1 only while a drag started by this control's OnMouseMove
            ' is running, because its Finally block resets it to -1.
            If _SelectionStart > -1 Then

                Dim SelectionBegin As Boolean = True

                ' Both ends are inclusive, so dropping right before or right after the dragged
                ' text is also refused.
                If SelectionBegin = ((charIndex >= _SelectionStart) AndAlso (charIndex <= _SelectionStart + _SelectionLength)) Then
                    ' Dropping onto the dragged text itself is not allowed.
                    e.Effect = DragDropEffects.None
                    Exit Sub
                End If

                ' Example: in "abcdef" "de" (start 3, length 2) is moved to index 1, so the stored
                ' start becomes 5. The drop yields "adebcdef", and OnMouseMove then removes index
                ' 5..6, leaving "adebcf".
                If SelectionBegin = ((e.Effect = DragDropEffects.Move) AndAlso (charIndex < _SelectionStart)) Then
                    ' Text inserted before the dragged text shifts it by its length.
                    _SelectionStart += _SelectionLength
                End If

            End If

            _Control.Focus()

            ' File drops are checked first, so data that also carries text is handled as files.
            If e.Data.GetDataPresent(DataFormats.FileDrop) Then

                ' Handle operation with files dragged outside this application.

                File = DragDrop.DragFiles(e)

                ' Copy inserts the entries from DragDrop.DragFiles joined by spaces, Link inserts
                ' only their file names, and Move and any other effect are refused without
                ' inserting anything.
                Select Case e.Effect
                    Case DragDropEffects.Copy
                        Text = String.Join(" ", File)
                    Case DragDropEffects.Move
                        e.Effect = DragDropEffects.None
                        GoTo Finish
                    Case DragDropEffects.Link
                        For i = 0 To File.GetUpperBound(0)
                            File(i) = IO.Path.GetFileName(File(i))
                        Next
                        Text = String.Join(" ", File)
                    Case Else
                        GoTo Finish
                End Select

            ElseIf e.Data.GetDataPresent(DataFormats.UnicodeText) Then

                ' Handle operation with text dragged from this application.

                Text = CStr(e.Data.GetData(DataFormats.UnicodeText))

            Else
                GoTo Finish
            End If

            ' Each branch selects the inserted text, so OnMouseMove can tell from the changed
            ' selection that the drop landed in this same control.
            Dim b As Boolean = True

            If b = (TextLength = 0) Then

                ' Case: TextBox is empty

                _Control.Text = Text
                [Select](0, Text.Length)

            ElseIf b = (charIndex = 0) Then

                ' Case: Move text from this and another control at the start of the text.

                _Control.Text = Text & _Control.Text
                [Select](0, Text.Length)

            ElseIf b = (charIndex = TextLength) Then

                ' Case: Move text from this and another control at the end of the text.

                _Control.Text = _Control.Text & Text
                [Select](TextLength, Text.Length)

            Else
                ' Example: "abcdef" with "XY" dropped at index 2 gives "abXYcdef" and selects "XY"
                ' at 2.
                _Control.Text = _Control.Text.Substring(0, charIndex) & Text & _Control.Text.Substring(charIndex)
                [Select](charIndex, Text.Length)
            End If

' Resets the saved drag selection of the base class and erases any insertion mark left by
' DragAction.
Finish:

            _DragSaveSelLength = 0
            _DragSaveSelPos = -1

            If Not _DragCursorRectangle.IsEmpty Then
                _Control.Invalidate(_DragCursorRectangle)
                _DragCursorRectangle = Rectangle.Empty
                _Control.Update()
            End If

        End Sub

        ''' <summary>
        ''' Runs during a drag over the control: it returns True and a Copy, Link or Move effect
        ''' when a drop is possible, and otherwise False and None.
        ''' </summary>
        Protected Overrides Function DragAction(target As Control, e As System.Windows.Forms.DragEventArgs) As Boolean

            Dim charIndex As Integer
            Dim Scroll As Boolean
            Dim s As Size, p As Point
            Dim c As Point, r As Size

            ' Only text and file lists can be dropped; other data is refused without drawing a
            ' mark.
            If Not (e.Data.GetDataPresent(DataFormats.UnicodeText) OrElse e.Data.GetDataPresent(DataFormats.FileDrop)) Then
                GoTo NotSupported
            End If

            p = _Control.PointToClient(New Point(e.X, e.Y))
            Scroll = True

            ' If the mouse is near the left-side of text, auto scroll left.
            If Scroll = (p.X < _Control.DisplayRectangle.X + 5) Then

                If _DragCursorRectangle.IsEmpty = False Then
                    _Control.Invalidate(_DragCursorRectangle)
                    _DragCursorRectangle = Rectangle.Empty
                    _Control.Update()
                End If

                ' Scroll left
                SendMessage(_Control.Handle, &H114, IntPtr.Zero, IntPtr.Zero)

                ' If the mouse is near the right-side of text, auto scroll right.
            ElseIf Scroll = (p.X > _Control.DisplayRectangle.X + _Control.DisplayRectangle.Width - 5) Then

                If _DragCursorRectangle.IsEmpty = False Then
                    _Control.Invalidate(_DragCursorRectangle)
                    _DragCursorRectangle = Rectangle.Empty
                    _Control.Update()
                End If

                ' Scroll right
                SendMessage(_Control.Handle, &H114, New IntPtr(1), IntPtr.Zero)

                ' If the mouse is near the top of text, auto scroll up.
            ElseIf Scroll = (p.Y < _Control.DisplayRectangle.Y + 5) Then

                If _DragCursorRectangle.IsEmpty = False Then
                    _Control.Invalidate(_DragCursorRectangle)
                    _DragCursorRectangle = Rectangle.Empty
                    _Control.Update()
                End If

                ' Scroll up
                SendMessage(_Control.Handle, &H115, IntPtr.Zero, IntPtr.Zero)

            ElseIf Scroll = (p.Y > _Control.DisplayRectangle.Y + _Control.DisplayRectangle.Height - 5) Then

                If _DragCursorRectangle.IsEmpty = False Then
                    _Control.Invalidate(_DragCursorRectangle)
                    _DragCursorRectangle = Rectangle.Empty
                    _Control.Update()
                End If

                ' Scroll down
                SendMessage(_Control.Handle, &H115, New IntPtr(1), IntPtr.Zero)

            End If

            ' While this control's own drag is active and InsideClientRect accepts the point, no
            ' mark is drawn and the drop is refused.
            If _DragActive AndAlso InsideClientRect(p) Then GoTo NoInsertionMark

            charIndex = GetCharIndexFromPosition(p)
            s = TextRenderer.MeasureText(CStr(GetCharFromPosition(p)), _Control.Font)
            c = GetPositionFromCharIndex(charIndex)

            ' Determine whether the insertion mark is before or after the character positionned under the mouse.
            If Math.Max(p.X - c.X, 0) > (s.Width >> 1) Then charIndex += 1

            ' The old mark area is invalidated before the rectangle is moved, so the old and new
            ' positions both get repainted.
            If Not _DragCursorRectangle.IsEmpty Then _Control.Invalidate(_DragCursorRectangle)

            ' Past the last character there is no position to ask the control for, so the mark
            ' goes at the last character's position plus its measured width less 7 pixels.
            If (charIndex >= TextLength) AndAlso (TextLength > 0) Then
                ' Insertion mark behind the last character.
                _DragCursorRectangle.Location = GetPositionFromCharIndex(charIndex - 1)
                r = TextRenderer.MeasureText(CStr(_Control.Text(charIndex - 1)), _Control.Font, Size.Empty, TextFormatFlags.TextBoxControl)
                r.Width = r.Width - 7
                _DragCursorRectangle.X = _DragCursorRectangle.X + r.Width
            Else
                _DragCursorRectangle.Location = GetPositionFromCharIndex(charIndex)
            End If

            ' The top edge always comes from the character under the mouse, even when X came from
            ' the last character.
            _DragCursorRectangle.Y = c.Y
            _DragCursorRectangle.Height = _CursorHeight
            _DragCursorRectangle.Width = 1
            _Control.Invalidate(_DragCursorRectangle)

            ' Paint the control at once.
            WndProc(New Message With {.HWnd = _Control.Handle, .Msg = WindowsMessages.WM_PAINT})

            If _Control.DisplayRectangle.Contains(p) Then

                ' Bit 8 of KeyState is the Ctrl key, so Ctrl forces Copy. Without it, files link
                ' and text moves.
                If e.KeyState And 8 Then
                    e.Effect = DragDropEffects.Copy
                ElseIf e.Data.GetDataPresent(DataFormats.FileDrop) Then
                    e.Effect = DragDropEffects.Link
                Else
                    e.Effect = DragDropEffects.Move
                End If

                Return True

            Else
                ' No drop if the mouse is located outside the text area.

                e.Effect = DragDropEffects.None
                Return False

            End If

' Reached while this control's own drag is inside its client area: the drop is refused and the
' mark erased.
NoInsertionMark:

            e.Effect = DragDropEffects.None

            If Not _DragCursorRectangle.IsEmpty Then
                _Control.Invalidate(_DragCursorRectangle)
                _DragCursorRectangle = Rectangle.Empty
                _Control.Update()
            End If

            Return False

NotSupported:

            e.Effect = DragDropEffects.None
            Return False

        End Function

        ''' <summary>
        ''' Starts a drag of the selected text once the mouse leaves _dragBoxFromMouseDown with a
        ''' button held, and after a Move it removes the text from its old place.
        ''' </summary>
        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)

            ' If the mouse moves outside the rectangle, start the drag.
            If (_dragBoxFromMouseDown <> Rectangle.Empty) _
                    AndAlso (Not _dragBoxFromMouseDown.Contains(e.X, e.Y)) _
                    AndAlso (e.Button <> MouseButtons.None) Then

                With CType(_Control, System.Windows.Forms.TextBox)

                    Dim Text As Rectangle

                    ' The size is measured within the client size, and an empty result, as for an
                    ' empty selection, starts no drag.
                    Text.Size = TextRenderer.MeasureText(SelectedText(), _Control.Font, _Control.ClientSize)

                    If Text.IsEmpty Then Exit Sub

                    ' The image has a 16-pixel margin on the left, with the text drawn on the
                    ' highlight colour to its right.
                    Using img As New Bitmap(Text.Width + 16, Text.Height, PixelFormat.Format24bppRgb)

                        Using gr As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(img)

                            Text.X = 16

                            gr.FillRectangle(SystemBrushes.Highlight, Text)
                            TextRenderer.DrawText(gr, SelectedText(), _Control.Font, Text, SystemColors.HighlightText, SystemColors.Highlight)
                        End Using

                        Dim dragItems As New List(Of Region)

                        ' Create an area. Used to determin what and how much of the image should to be moved.
                        Dim clipRect As New Rectangle(16, 0, Math.Min(Text.Width, 100), Math.Min(Text.Height, 100))
                        Dim reg As New Region(clipRect)
                        dragItems.Add(reg.Clone)

                        clipRect = New Rectangle(0, 0, 16, 16)
                        reg.Union(New Region(clipRect))
                        dragItems.Add(reg)

                        Using dragArgs As New WPDragWindowEventArgs(_Control, True, img, dragItems)

                            _DragActive = True

                            Dim obj As New DataObject
                            Dim result As DragDropEffects

                            obj.SetText(SelectedText())

                            ' Stores the dragged span for OnDragDrop and for the removal below; a
                            ' negative length is turned positive by moving the start back by that
                            ' length.
                            GetSelectionStartAndLength(_SelectionStart, _SelectionLength)
                            If _SelectionLength < 0 Then
                                _SelectionLength = Math.Abs(_SelectionLength)
                                _SelectionStart = _SelectionStart - _SelectionLength
                            End If

                            Try

                                result = _Control.DoDragDrop(obj, DragDropEffects.All)

                                Select Case result

                                    Case DragDropEffects.Move

                                        ' Exit Sub here still runs the Finally block, so the drag
                                        ' state is reset on this path too.
                                        If TextLength <= 0 OrElse
                                                _SelectionLength <= 0 OrElse
                                                _SelectionStart <= -1 Then
                                            Exit Sub
                                        End If

                                        ' The current selection is compared with the stored span.
                                        ' If they differ, a drop into this control selected the
                                        ' inserted text, and the selection is restored around it
                                        ' after the removal.
                                        Dim oldSelStart, oldSelLength As Integer
                                        GetSelectionStartAndLength(oldSelStart, oldSelLength)

                                        Try
                                            Dim SelectionBegin As Boolean = True

                                            ' At the start of the text, the remaining text loses
                                            ' its first _SelectionLength characters, so an
                                            ' inserted selection shifts left by that length, down
                                            ' to 0 at least.
                                            If (SelectionBegin = (_SelectionStart = 0)) Then
                                                _Control.Text = _Control.Text.Substring(_SelectionLength)
                                                If _SelectionStart <> oldSelStart OrElse _SelectionLength <> oldSelLength Then
                                                    [Select](Math.Max(oldSelStart - _SelectionLength, 0), oldSelLength)
                                                Else
                                                    [Select](0, 0)
                                                End If
                                            ElseIf (SelectionBegin = (_SelectionStart + _SelectionLength >= TextLength)) Then
                                                ' At the end of the text only the prefix is kept,
                                                ' and an inserted selection before it keeps its
                                                ' position.
                                                _Control.Text = _Control.Text.Substring(0, _SelectionStart)
                                                If _SelectionStart <> oldSelStart OrElse _SelectionLength <> oldSelLength Then
                                                    [Select](oldSelStart, oldSelLength)
                                                ElseIf Not _DragActive Then
                                                    [Select](TextLength, 0)
                                                End If
                                            Else
                                                ' Example: "abcdef", "bc" (1, 2) dropped at 5 gives
                                                ' "abcdebcf" with "bc" selected at 5. Removing 1..2
                                                ' gives "adebcf", and since 5 > 1 the selection
                                                ' moves to 3, still "bc".
                                                _Control.Text = _Control.Text.Substring(0, _SelectionStart) & _Control.Text.Substring(_SelectionStart + _SelectionLength)
                                                If _SelectionStart <> oldSelStart OrElse _SelectionLength <> oldSelLength Then
                                                    If oldSelStart <= _SelectionStart Then
                                                        [Select](oldSelStart, oldSelLength)
                                                    Else
                                                        [Select](Math.Max(oldSelStart - _SelectionLength, 0), oldSelLength)
                                                    End If
                                                Else
                                                    [Select](_SelectionStart, 0)
                                                End If
                                            End If
                                        Catch
                                        End Try

                                End Select

                            Finally
                                ' Always runs, so OnDragDrop and DragAction no longer treat later
                                ' drags as coming from this control.
                                _SelectionLength = 0
                                _SelectionStart = -1
                                _DragActive = False
                            End Try

                        End Using

                    End Using

                End With

            End If

        End Sub

        ''' <summary>
        ''' This and the overrides below cast _Control to TextBox on every call and pass the call
        ''' straight to it.
        ''' </summary>
        Public Overrides Function GetPositionFromCharIndex(index As Integer) As Point
            Return CType(_Control, System.Windows.Forms.TextBox).GetPositionFromCharIndex(index)
        End Function

        Public Overrides Function GetCharIndexFromPosition(pt As Point) As Integer
            Return CType(_Control, System.Windows.Forms.TextBox).GetCharIndexFromPosition(pt)
        End Function

        Public Overrides Function SelectedText() As String
            Return CType(_Control, System.Windows.Forms.TextBox).SelectedText
        End Function

        Public Overrides Property SelectionStart As Integer
            Get
                Return CType(_Control, System.Windows.Forms.TextBox).SelectionStart
            End Get
            Set(value As Integer)
                CType(_Control, System.Windows.Forms.TextBox).SelectionStart = value
            End Set
        End Property

        Public Overrides Sub [Select](start As Integer, length As Integer)
            CType(_Control, System.Windows.Forms.TextBox).Select(start, length)
        End Sub

        Public Overrides ReadOnly Property TextLength As Integer
            Get
                Return CType(_Control, System.Windows.Forms.TextBox).TextLength
            End Get
        End Property

        Public Overrides Property SelectionLength As Integer
            Get
                Return CType(_Control, System.Windows.Forms.TextBox).SelectionLength
            End Get
            Set(value As Integer)
                CType(_Control, System.Windows.Forms.TextBox).SelectionLength = value
            End Set
        End Property

        ''' <summary>
        ''' Reads start and length in one call; OnMouseMove uses it to take the selection before the
        ''' drag and again after it, for comparison.
        ''' </summary>
        Protected Overrides Sub GetSelectionStartAndLength(ByRef SelStart As Integer, ByRef selLength As Integer)
            With CType(_Control, System.Windows.Forms.TextBox)
                SelStart = .SelectionStart
                selLength = .SelectionLength
            End With
        End Sub

    End Class

End Namespace
