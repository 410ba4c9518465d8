' Adapts a ComboBox to the shared drag-and-drop handling of WPDragDropBasics, so it can accept
' dropped text or file lists and start a drag of its own text. While a drag is over the control,
' DragAction picks the effect from the Ctrl key and the data format, and OnDragDrop applies that
' effect to the text. An outgoing drag begins in OnMouseMove once the pointer leaves the rectangle
' stored by DragStart. It builds a highlighted bitmap of the text and two regions for
' WPDragWindowEventArgs, and keeps _DragActive set only while DoDragDrop runs. The position
' helpers estimate character positions by measuring text prefixes with TextRenderer.
Imports System.Drawing.Imaging

Namespace RenraRia.Dialog.Routinen.DragDropBasics

    <DebuggerStepThrough()>
    Public Class WPDragDropComboBox : Inherits WPDragDropBasics

        Public Sub New(Ctrl As System.Windows.Forms.ComboBox)
            MyBase.New(Ctrl)
        End Sub


        ''' <summary>
        ''' Dropped text replaces the whole text and is selected. For a file list, Copy joins the
        ''' full paths with no separator and Link joins only the file names, so dropping C:\a\x.txt
        ''' and C:\b\y.txt as Link gives "x.txty.txt".
        ''' </summary>
        Protected Overrides Sub OnDragDrop(e As System.Windows.Forms.DragEventArgs) '#####
            Dim isFileDrop As Boolean = e.Data.GetDataPresent(DataFormats.FileDrop)

            If Not isFileDrop Then
                If e.Data.GetDataPresent(DataFormats.UnicodeText) Then
                    _Control.Text = e.Data.GetData(DataFormats.UnicodeText)
                    CType(_Control, System.Windows.Forms.ComboBox).SelectAll()
                End If
            Else
                Dim dropFiles() As String = DragDrop.DragFiles(e)
                Select Case e.Effect
                    Case DragDropEffects.Copy
                        _Control.Text = String.Join("", dropFiles)
                        CType(_Control, System.Windows.Forms.ComboBox).SelectAll()
                    Case DragDropEffects.Move
                        ' A Move of files leaves the text unchanged and only reports no effect.
                        e.Effect = DragDropEffects.None
                    Case DragDropEffects.Link
                        For x As Integer = 0 To dropFiles.GetUpperBound(0)
                            dropFiles(x) = System.IO.Path.GetFileName(dropFiles(x))
                        Next
                        _Control.Text = String.Join("", dropFiles)
                        CType(_Control, System.Windows.Forms.ComboBox).SelectAll()
                End Select
            End If

            ' Every drop resets the saved selection to length 0 and position -1, even when nothing
            ' was inserted.
            _DragSaveSelLength = 0
            _DragSaveSelPos = -1
            _Control.Focus()
        End Sub


        ''' <summary>
        ''' Returns False with effect None when the data has neither Unicode text nor a file list,
        ''' or when the pointer is outside DisplayRectangle. Otherwise Ctrl gives Copy, a file list
        ''' gives Link and plain text gives Move.
        ''' </summary>
        Protected Overrides Function DragAction(target As Control, e As DragEventArgs) As Boolean
            If Not e.Data.GetDataPresent(DataFormats.UnicodeText) AndAlso
               Not e.Data.GetDataPresent(DataFormats.FileDrop) Then
                e.Effect = DragDropEffects.None
                Return False
            End If

            ' DragEventArgs reports screen coordinates, so they are converted before the hit test.
            Dim p As Point = _Control.PointToClient(New Point(e.X, e.Y))
            If Not _Control.DisplayRectangle.Contains(p) Then
                e.Effect = DragDropEffects.None
                Return False
            ElseIf (e.KeyState And 8) <> 0 Then '  CTRL KEY
                e.Effect = DragDropEffects.Copy
            Else
                If e.Data.GetDataPresent(DataFormats.FileDrop) Then
                    e.Effect = DragDropEffects.Link
                Else
                    e.Effect = DragDropEffects.Move
                End If
            End If

            Return True
        End Function


        Protected Overrides Sub DragStart(e As MouseEventArgs)
            ' Storing the whole display rectangle means a drag starts only after a later mouse
            ' move falls outside the control's display area.
            _dragBoxFromMouseDown = _Control.DisplayRectangle
        End Sub


        Protected Overrides Sub OnMouseEnter(r As Boolean, e As EventArgs)
            MyBase.OnMouseEnter(False, e)
        End Sub
        Protected Overrides Sub OnMouseLeave(r As Boolean, e As EventArgs)
            ' The Move result in OnMouseMove clears the source text only while _In is False, and
            ' leaving the control sets it False.
            _In = False
            MyBase.OnMouseLeave(False, e)
        End Sub
        '   ##############################################################../
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            DragStart(e)
        End Sub
        '   ##############################################################../
        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            ' For a Rectangle, Nothing is the empty default value, so this test passes only once
            ' DragStart has stored a rectangle.
            If _dragBoxFromMouseDown <> Nothing AndAlso
               Not _dragBoxFromMouseDown.Contains(e.X, e.Y) Then '  Remember to disable AllowDrop at the combobox!
                With CType(_Control, System.Windows.Forms.ComboBox)
                    Dim dragData As New List(Of Rectangle)
                    Dim tmpRect As Rectangle
                    ' Empty text measures as zero size, so no drag image or drag is created for
                    ' it.
                    tmpRect.Size = TextRenderer.MeasureText(_Control.Text, _Control.Font, _Control.ClientSize)
                    If tmpRect.IsEmpty Then Exit Sub
                    ' The bitmap is 16 pixels wider than the text, leaving a left strip for the
                    ' 16x16 square added to the second region.
                    Using tmpImg As New Bitmap(tmpRect.Width + 16, tmpRect.Height, PixelFormat.Format24bppRgb)
                        Using tmpGra As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(tmpImg)
                            '   Add DragGraphicOn
                            tmpRect.X = 16
                            tmpGra.FillRectangle(SystemBrushes.Highlight, tmpRect)
                            TextRenderer.DrawText(tmpGra, _Control.Text, _Control.Font, tmpRect, SystemColors.HighlightText, SystemColors.Highlight)
                        End Using

                        Dim dragRegionData As New List(Of Region)
                        ' The text region starts at x 16 and is capped at 100 by 100. A text
                        ' measuring 240x18 gives the rectangle 16,0,100,18.
                        Dim tmpReg As New Region(New Rectangle(16, 0, Math.Min(tmpRect.Width, 100), Math.Min(tmpRect.Height, 100)))
                        ' Union changes tmpReg in place, so a clone keeps the text-only region as
                        ' the first entry.
                        dragRegionData.Add(tmpReg.Clone)
                        tmpReg.Union(New Region(New Rectangle(0, 0, 16, 16)))
                        dragRegionData.Add(tmpReg)

                        Using DragWindow As New WPDragWindowEventArgs(_Control, True, tmpImg, dragRegionData)
                            _DragActive = True
                            '       Drop Object is the ComboBox
                            Dim dataThing As New DataObject
                            dataThing.SetText(_Control.Text)
                            Try
                                ' DoDragDrop blocks until the drop ends and returns the effect the
                                ' target chose from all offered effects. The Finally clears
                                ' _DragActive even if it throws.
                                Dim finalEffect As DragDropEffects = _Control.DoDragDrop(dataThing, DragDropEffects.All)
                                Select Case finalEffect
                                    Case DragDropEffects.Move                   '   Source
                                        If Not _In Then _Control.Text = ""
                                    Case DragDropEffects.None                   '   Source
                                    Case DragDropEffects.Copy                   '   Target

                                    Case DragDropEffects.Link                   '   Target
                                End Select
                            Finally
                                _DragActive = False
                            End Try
                        End Using
                    End Using
                End With
            End If
        End Sub

#Region "Drag Support Methods"
        Public Overrides Function GetPositionFromCharIndex(index As Integer) As Point '    Used for the Drag&Drop Insert Positioning -> Manage the Left/Right Halves
            Dim tmpSiz As Size = TextRenderer.MeasureText(_Control.Text.Substring(0, index + 1), _Control.Font, Nothing, TextFormatFlags.TextBoxControl)
            ' VB applies subtraction before >>, so Y is half the height difference: a display
            ' height of 21 and a text height of 15 give 3. Substring needs index + 1 to be no more
            ' than the text length.
            Return New Point(tmpSiz.Width, _Control.DisplayRectangle.Height - tmpSiz.Height >> 1)
        End Function

        ''' <summary>
        ''' Measures prefixes of length 1 to Length - 1 and returns the first length whose width
        ''' exceeds position.X. With widths 7 and 14 for "a" and "ab" in "abc", an X of 10 returns
        ''' 2. It returns 0 when no prefix is wider, and always for text shorter than two
        ''' characters.
        ''' </summary>
        Public Overrides Function GetCharIndexFromPosition(position As Point) As Integer
            Dim _valText As String = _Control.Text
            For x As Integer = 1 To _valText.Length - 1
                Dim tmpSiz As Size = TextRenderer.MeasureText(_valText.Substring(0, x), _Control.Font, Nothing, TextFormatFlags.TextBoxControl)
                If tmpSiz.Width > position.X Then
                    Return x
                End If
            Next
            Return 0
        End Function

        Public Overrides Function SelectedText() As String '           A part of the .Net Framework Control
            Return CType(_Control, System.Windows.Forms.ComboBox).SelectedText
        End Function

        Public Overrides Property SelectionStart As Integer '           A part of the .Net Framework Control
            Get
                Return CType(_Control, System.Windows.Forms.ComboBox).SelectionStart
            End Get
            Set(value As Integer)
                CType(_Control, System.Windows.Forms.ComboBox).SelectionStart = value
            End Set
        End Property
        Public Overrides Property SelectionLength As Integer '           A part of the .Net Framework Control
            Get
                Return CType(_Control, System.Windows.Forms.ComboBox).SelectionLength
            End Get
            Set(value As Integer)
                CType(_Control, System.Windows.Forms.ComboBox).SelectionLength = value
            End Set
        End Property

        Public Overloads Overrides Sub [Select](start As Integer, length As Integer) '       A part of the .Net Framework Control
            CType(_Control, System.Windows.Forms.ComboBox).Select(start, length)
        End Sub

        Public Overrides ReadOnly Property TextLength As Integer
            Get
                Dim tmpTxt As String = _Control.Text
                ' Both null and empty text report a length of 0.
                If String.IsNullOrEmpty(tmpTxt) Then Return 0
                Return tmpTxt.Length
            End Get
        End Property

        Protected Overrides Sub GetSelectionStartAndLength(ByRef strtPos As Integer, ByRef selLen As Integer) '  A part of the .Net Framework Control
            ' Both values are read from the ComboBox's own selection and returned through the
            ' ByRef parameters.
            With CType(_Control, System.Windows.Forms.ComboBox)
                strtPos = .SelectionStart
                selLen = .SelectionLength
            End With
        End Sub
#End Region

    End Class

End Namespace
