' Implements a single-line text editor that draws itself onto a host WinForms control instead of
' being a control itself. The text lives in a StringBuilder, and the selection is a start index
' plus a signed length, with the caret at start plus length. A paint control supplies the Paint,
' mouse and key events, and an action control supplies focus and font; the Control property sets
' both to one control. Each change invalidates the client rectangle but forces a synchronous
' Update only while the layout counter is zero, so SuspendLayout and ResumeLayout pairs batch
' repaints. Paint splits the text into three pieces around the selection, measures them with GDI+
' character ranges, scrolls horizontally through _TextRectangle.X, and draws a caret that a timer
' toggles while the action control has focus.
Imports System.Drawing.Drawing2D
Imports System.Text

<DebuggerStepThrough()> _
Partial Public Class Edit
    Implements IDisposable

    Public Declare Auto Function GetCaretBlinkTime Lib "user32" () As Integer

    ''' <summary>
    ''' Measured in the ClientRectangle setter to get the line height, and stored or returned by
    ''' Text in place of a missing value.
    ''' </summary>
    Private Const MeasureText As String = "eņ"

    ''' <summary>
    ''' NextWord, PrevWord and StartOfWord treat every character of this string as a word delimiter.
    ''' </summary>
    Public Shared ReadOnly WordDelimiter As String = MeasureText

    ''' <summary>
    ''' Raised by the Text setter and by every user edit path (paste, delete, backspace, typed
    ''' characters).
    ''' </summary>
    Public Event TextChanged As EventHandler
    ''' <summary>
    ''' Raised only by user edits, never by the Text setter, so a host can tell typing apart from
    ''' programmatic assignment.
    ''' </summary>
    Public Event ModifiedChanged As EventHandler
    Public Event ReadOnlyChanged As EventHandler
    ''' <summary>
    ''' Raised from KeyDown when a plain Tab arrives, leaving focus movement to the host.
    ''' </summary>
    Public Event TabLeave As EventHandler

    Private _Text As New StringBuilder
    ''' <summary>
    ''' Signed: a negative length means the selection runs leftwards from _SelectionStart, and the
    ''' caret is always at _SelectionStart + _SelectionLength.
    ''' </summary>
    Private _SelectionLength As Integer = 0
    Private _SelectionStart As Integer = 0
    ''' <summary>
    ''' Area in paint-control coordinates; once a paint control exists, the setter overrides its
    ''' height with the measured line height.
    ''' </summary>
    Private _ClientRectangle As Rectangle = Rectangle.Empty
    ''' <summary>
    ''' X is the horizontal scroll offset (zero or negative) applied when painting, and Width is the
    ''' measured width of the whole text.
    ''' </summary>
    Private _TextRectangle As RectangleF = Rectangle.Empty
    Private _SelectionRectangle As Rectangle = Rectangle.Empty
    Private _bCursorMove As Boolean = False
    ''' <summary>
    ''' WithEvents so the Handles clauses below attach to whichever control is currently assigned.
    ''' </summary>
    Private WithEvents _PaintControl As Control = Nothing
    Private WithEvents _ActionControl As Control = Nothing
    Private _Font As Font = Nothing

    Private _BlinkTime As Integer = SystemInformation.CaretBlinkTime ' what user32's GetCaretBlinkTime gives; Mono has no user32
    Private SelectionForeColor As Color = SystemColors.HighlightText
    Private SelectionBackColor As Color = SystemColors.Highlight

    ''' <summary>
    ''' The three slots hold the text before the selection, the selection, and the text after it,
    ''' and are rebuilt on every paint.
    ''' </summary>
    Private _TextDrawing(0 To 2) As String
    Private _TextMeasure(0 To 2) As SizeF
    Private _TextCharacterRanges(0 To 2) As CharacterRange


    Private _BrushForeColor As New SolidBrush(SystemColors.WindowText)
    Private _BrushForeColorSelected As New SolidBrush(SelectionForeColor)
    Private _BrushBackColorSelected As New SolidBrush(SelectionBackColor)

    Private _TextFormat As New StringFormat
    ''' <summary>
    ''' The caret is drawn only while this is True; the timer toggles it, and key and mouse input
    ''' set it so the caret shows at once after input.
    ''' </summary>
    Private _Blink As Boolean = False
    ''' <summary>
    ''' Created on focus gain and disposed on focus loss or in StopCursor; WithEvents re-attaches
    ''' Tick automatically on each assignment.
    ''' </summary>
    Protected WithEvents oTimer As Timer
    Private _HandlerState As HandlerState = HandlerState.Empty
    ''' <summary>
    ''' Nesting depth of SuspendLayout; while above zero, Paint exits early and no method calls
    ''' Update.
    ''' </summary>
    Private _LayoutCounter As Integer = 0
    Private _ReadOnly As Boolean = False
    Private _Enabled As Boolean = True
    Private _MaxLength As Integer = -1
    Private disposedValue As Boolean
    ''' <summary>
    ''' True from a left MouseDown until MouseUp; MouseMove extends the selection only while it is
    ''' set.
    ''' </summary>
    Private _MouseSelectionStart As Boolean = False

    ''' <summary>
    ''' Deadline set 1.5 seconds after a double-click; a left click before it selects all the text.
    ''' </summary>
    Private _bDoubleClickOutTime As Date = System.DateTime.MinValue
    ''' <summary>
    ''' Cursor captured on MouseEnter and restored on MouseLeave or when the pointer leaves the
    ''' client rectangle.
    ''' </summary>
    Private _SaveCursor As Cursor

    Private Enum HandlerState
        Empty = 0
        All = 1
        Difference = 2
    End Enum

    Public Sub New()

        With _TextFormat
            ' Trailing spaces must count in measurements, otherwise the caret would not move right
            ' after typing a space and hit-testing would skip them.
            .FormatFlags = StringFormatFlags.MeasureTrailingSpaces

            ' Vertical centring keeps measured regions and drawn text on the same baseline within
            ' the line box.
            .LineAlignment = StringAlignment.Center
            .Alignment = StringAlignment.Near
            .Trimming = StringTrimming.None
        End With

    End Sub

    Public Sub SuspendLayout()
        _LayoutCounter += 1
    End Sub

    ''' <summary>
    ''' Calls at depth zero are ignored; only the call that brings the depth back to zero repaints.
    ''' For example, two SuspendLayout calls followed by one ResumeLayout leave the depth at 1 and
    ''' draw nothing.
    ''' </summary>
    Public Sub ResumeLayout()
        If _LayoutCounter = 0 Then Exit Sub
        _LayoutCounter -= 1
        If _LayoutCounter = 0 Then
            If _PaintControl IsNot Nothing Then
                _PaintControl.Invalidate(_ClientRectangle)
                _PaintControl.Update()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Collapses the selection to a caret and clamps it into 0..Length; for a text of length 5,
    ''' Start 9 gives 5 and Start -1 gives 0. Without a paint control nothing changes.
    ''' </summary>
    Private Sub SetSelectionStart(Start As Integer)
        If _PaintControl Is Nothing Then Exit Sub
        _bCursorMove = True
        _SelectionStart = Start
        _SelectionLength = 0
        If _SelectionStart < 0 Then _SelectionStart = 0
        If _SelectionStart > _Text.Length Then
            _SelectionStart = _Text.Length
        End If
        _PaintControl.Invalidate(_ClientRectangle)
        If _LayoutCounter = 0 Then
            _PaintControl.Update()
        End If
    End Sub

    ''' <summary>
    ''' Scans forward and returns the first non-delimiter that follows at least one delimiter, or
    ''' the text length if none exists. If positions 2 and 3 hold delimiters and position 4 does
    ''' not, NextWord(0) returns 4, so a word selection includes its trailing delimiters.
    ''' </summary>
    Public Function NextWord(start As Integer) As Integer
        Dim bFoundDelimiter As Boolean = False
        For i As Integer = start To _Text.Length - 1
            Select Case True
                Case WordDelimiter.Contains(Text(i))
                    bFoundDelimiter = True
                Case Else
                    If bFoundDelimiter Then
                        Return i
                    End If
            End Select
        Next
        Return _Text.Length
    End Function

    ''' <summary>
    ''' Scans back from start - 1, skips delimiters until a non-delimiter is seen, then returns the
    ''' index just after the next delimiter, or 0. With delimiters at 2 and 3 and letters elsewhere,
    ''' PrevWord(6) sees letters at 5 and 4, then the delimiter at 3, and returns 4.
    ''' </summary>
    Public Function PrevWord(start As Integer) As Integer
        Dim bFoundLetter As Boolean = False
        For i As Integer = start - 1 To 0 Step -1
            Select Case True
                Case WordDelimiter.Contains(Text(i))
                    If bFoundLetter Then
                        Return i + 1
                    End If
                Case Else
                    bFoundLetter = True
            End Select
        Next
        Return 0
    End Function

    ''' <summary>
    ''' True at index 0 or where a non-delimiter follows a delimiter; false at or past the end. The
    ''' Select Case on True takes the first Case whose expression is True.
    ''' </summary>
    Public Function StartOfWord(index As Integer) As Boolean
        If index = 0 Then Return True
        Dim bTrue As Boolean = True
        Select Case bTrue
            Case index = _Text.Length AndAlso WordDelimiter.Contains(_Text(index - 1))
                Return False
            Case index >= _Text.Length
                Return False
            Case Not WordDelimiter.Contains(_Text(index)) AndAlso WordDelimiter.Contains(_Text(index - 1))
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' An empty selection leaves the clipboard untouched; reading SelectedText also normalizes a
    ''' negative selection as a side effect.
    ''' </summary>
    Public Sub Copy()
        Dim sText As String = SelectedText
        If String.IsNullOrEmpty(sText) Then Exit Sub
        Clipboard.SetText(sText)
    End Sub

    ''' <summary>
    ''' The selection is removed first, so pasted text replaces it and the caret ends up after the
    ''' inserted text.
    ''' </summary>
    Public Sub Paste()
        If _ReadOnly Then Exit Sub
        DeleteSelectedText()
        Dim sText As String = Clipboard.GetText()
        If sText.Length > 0 Then
            ' Applies the same character substitution as the Text setter, so pasted and assigned
            ' text are filtered alike.
            sText = sText.Replace(vbFormFeed, "!").Replace(vbVerticalTab, "")
            _Text.Insert(_SelectionStart, sText)
            SetSelectionStart(_SelectionStart + sText.Length)
            RaiseEvent TextChanged(Me, New EventArgs)
            RaiseEvent ModifiedChanged(Me, New EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' In read-only mode the text is still copied but not removed.
    ''' </summary>
    Public Sub Cut()
        Dim sText As String = SelectedText
        If String.IsNullOrEmpty(sText) Then Exit Sub
        Clipboard.SetText(sText)
        If Not _ReadOnly Then
            DeleteSelectedText()
        End If
    End Sub

    ''' <summary>
    ''' A negative selection is turned into its positive form first: start 5 and length -3 become
    ''' start 2 and length 3, so characters 2 to 4 are removed and the caret lands on 2.
    ''' </summary>
    Public Sub DeleteSelectedText()
        If _ReadOnly Then Exit Sub
        If _SelectionLength = 0 Then Exit Sub
        If _SelectionLength < 0 Then
            _SelectionStart += _SelectionLength
            _SelectionLength = Math.Abs(_SelectionLength)
        End If
        _Text.Remove(_SelectionStart, _SelectionLength)
        SetSelectionStart(_SelectionStart)
        RaiseEvent TextChanged(Me, New EventArgs)
        RaiseEvent ModifiedChanged(Me, New EventArgs)
    End Sub

    Public Sub SelectAll()
        SetSelection(0, _Text.Length)
    End Sub

    ''' <summary>
    ''' Clamps the start into the text, then limits the length so both ends stay inside it. With a
    ''' text of length 10, SetSelection(8, 5) gives length 2 and SetSelection(3, -7) gives length
    ''' -3.
    ''' </summary>
    Public Sub SetSelection(Start As Integer, Length As Integer)
        If _PaintControl IsNot Nothing Then
            _PaintControl.Invalidate(_ClientRectangle)
            _bCursorMove = True
            _SelectionStart = Start
            _SelectionLength = Length
            If _SelectionStart < 0 Then _SelectionStart = 0
            If _SelectionStart > _Text.Length Then
                _SelectionStart = _Text.Length
            End If
            If _SelectionLength < 0 Then
                If _SelectionStart + _SelectionLength < 0 Then _SelectionLength = -_SelectionStart
            End If
            If _SelectionLength > _Text.Length - _SelectionStart Then
                _SelectionLength = _Text.Length - _SelectionStart
            End If
            If _LayoutCounter = 0 Then
                _PaintControl.Update()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hit-tests by measuring one character at a time as a character range and returns the first
    ''' whose box, stretched to the full line height, contains the point; a point right of every
    ''' character yields the text length. This costs one MeasureCharacterRanges call per character.
    ''' </summary>
    Public Function GetCharIndexFromPosition(pt As Point) As Integer
        If _PaintControl Is Nothing Then Return 0
        Using graphic As Graphics = _PaintControl.CreateGraphics()
            pt.Offset(_ClientRectangle.Location)
            ' Only X matters: the point is moved to the vertical middle of the line.
            pt.Y = _ClientRectangle.Y + (_ClientRectangle.Height >> 1)
            Dim TextRectangle As RectangleF = _ClientRectangle
            TextRectangle.X += _TextRectangle.X
            Dim TextCharacterRanges(0 To 0) As CharacterRange
            ' Works on a clone so the measurable ranges that Paint sets on the shared _TextFormat
            ' are not overwritten.
            Using TextFormat As StringFormat = CType(_TextFormat.Clone, StringFormat)
                Dim TextRegions() As Region
                Dim Text As String
                Text = _Text.ToString
                TextRectangle.Size = graphic.MeasureString(Text, _Font, Integer.MaxValue, _TextFormat)
                ' The extra 16 pixels keep the last character from being clipped out of the
                ' measuring rectangle.
                TextRectangle.Width += 16
                Try
                    TextCharacterRanges(0).Length = 1
                    graphic.ResetClip()
                    Dim i As Integer
                    For i = 0 To _Text.Length - 1
                        TextCharacterRanges(0).First = i
                        TextFormat.SetMeasurableCharacterRanges(TextCharacterRanges)
                        TextRegions = graphic.MeasureCharacterRanges(Text, _Font, TextRectangle, TextFormat)
                        Dim bounds As RectangleF
                        bounds = TextRegions(0).GetBounds(graphic)
                        bounds.Y = _ClientRectangle.Y
                        bounds.Height = _ClientRectangle.Height
                        If bounds.Contains(pt) Then
                            Return i
                        End If
                    Next
                    ' Reached when the point lies right of all characters, which places the caret
                    ' at the end.
                    Return _Text.Length
                Finally
                    TextCharacterRanges = Nothing
                    TextRegions = Nothing
                End Try
            End Using

        End Using
        Return 0
    End Function

    ''' <summary>
    ''' Returns the Nothing character when there is no paint control or the text is empty.
    ''' </summary>
    Public Function GetCharFromPosition(pt As Point) As Char
        If _PaintControl IsNot Nothing AndAlso _Text.Length > 0 Then
            Return _Text(GetCharIndexFromPosition(pt))
        End If
        Return Nothing
    End Function

    Public Property Control() As Control
        Get
            ' The control is reported only while paint and action control are the same object;
            ' after separate assignments the getter yields Nothing.
            If _PaintControl Is _ActionControl Then
                Return _PaintControl
            Else
                Return Nothing
            End If
        End Get
        Set(value As Control)
            ' StopCursor must run before the fields change so the key handlers are detached from
            ' the previous control and not left attached twice.
            StopCursor()
            _PaintControl = value
            _ActionControl = value
            If value IsNot Nothing Then
                ApplyFocusedStateToDraw(HandlerState.All)
                _Font = _ActionControl.Font
                ' An explicit ClientRectangle set earlier is kept; only an empty one is taken from
                ' the control.
                If _ClientRectangle.IsEmpty Then
                    ClientRectangle = _PaintControl.ClientRectangle
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Changes only the source of focus and font; the key handlers stay on the paint control.
    ''' </summary>
    Public Property ActionControl() As Control
        Get
            Return _ActionControl
        End Get
        Set(value As Control)
            StopCursor()
            _ActionControl = value
            ApplyFocusedStateToDraw(HandlerState.Difference)
            If _ActionControl Is Nothing Then Exit Property
            _Font = _ActionControl.Font
        End Set
    End Property

    ''' <summary>
    ''' Key handlers follow the paint control, so reassigning it moves them through StopCursor and
    ''' ApplyFocusedStateToDraw.
    ''' </summary>
    Public Property PaintControl() As Control
        Get
            Return _PaintControl
        End Get
        Set(value As Control)
            StopCursor()
            _PaintControl = value
            ApplyFocusedStateToDraw(HandlerState.Difference)
            If _PaintControl IsNot Nothing Then
                If _ClientRectangle.IsEmpty Then
                    ClientRectangle = _PaintControl.ClientRectangle
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only changes the brush; the new colour appears on the next paint, so call Refresh to see it
    ''' at once.
    ''' </summary>
    Public Property ForeColor() As Color
        Get
            Return _BrushForeColor.Color
        End Get
        Set(value As Color)
            _BrushForeColor.Color = value
        End Set
    End Property

    ''' <summary>
    ''' ReadOnlyChanged is raised on every assignment, even when the value does not change.
    ''' </summary>
    Public Property [ReadOnly]() As Boolean
        Get
            Return _ReadOnly
        End Get
        Set(value As Boolean)
            _ReadOnly = value
            RaiseEvent ReadOnlyChanged(Me, New EventArgs)
        End Set
    End Property

    ''' <summary>
    ''' Read only by Paint, where False draws the whole text in gray with no highlight; it triggers
    ''' no repaint itself.
    ''' </summary>
    Public Property Enabled() As Boolean
        Get
            Return _Enabled
        End Get
        Set(value As Boolean)
            _Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' The getter falls back to MeasureText only when the buffer is gone, which happens after
    ''' Dispose.
    ''' </summary>
    Public Property Text() As String
        Get
            If _Text IsNot Nothing Then
                Return _Text.ToString
            Else
                Return MeasureText
            End If
        End Get

        Set(value As String)
            ' In Visual Basic a string compared with Nothing also matches the empty string, so
            ' both Nothing and an empty value store MeasureText.
            If value = Nothing Then
                value = MeasureText
            End If

            value = value.Replace(vbFormFeed, "!").Replace(vbVerticalTab, "")

            ' Assignment resets the caret to 0 and raises TextChanged but not ModifiedChanged.
            _Text.Remove(0, _Text.Length)
            _Text.Append(value)
            _SelectionStart = 0
            _SelectionLength = 0

            If _PaintControl IsNot Nothing Then
                _PaintControl.Invalidate(_ClientRectangle)
                If _LayoutCounter = 0 Then
                    _PaintControl.Update()
                End If
            End If

            RaiseEvent TextChanged(Me, New EventArgs)
        End Set
    End Property

    ''' <summary>
    ''' With a paint control the caller's height is replaced by the measured height of MeasureText
    ''' in the current font, and the scroll offset is reset; without one the value is stored
    ''' unchanged.
    ''' </summary>
    Public Property ClientRectangle() As Rectangle
        Get
            Return _ClientRectangle
        End Get
        Set(Value As Rectangle)
            Dim rectOld As Rectangle = _ClientRectangle
            _ClientRectangle = Value
            If _PaintControl IsNot Nothing Then
                ' The font is resolved from the action control, then the paint control, then a
                ' clone of the default control font.
                If _Font Is Nothing Then
                    If _ActionControl IsNot Nothing Then
                        _Font = _ActionControl.Font
                    Else
                        _Font = _PaintControl.Font
                    End If
                    If _Font Is Nothing Then
                        _Font = DirectCast(System.Windows.Forms.Control.DefaultFont.Clone, Font)
                    End If
                End If
                Using Graphic As Graphics = _PaintControl.CreateGraphics()
                    Dim sz As SizeF = Graphic.MeasureString(MeasureText, _Font)
                    _ClientRectangle.Height = CInt(sz.Height)
                    ' Setting the location to the origin puts the scroll offset back to zero.
                    _TextRectangle = New Rectangle(Point.Empty, sz.ToSize)
                End Using
                ' Invalidating both the old and the new rectangle erases the old area when the
                ' editor moves or shrinks.
                _PaintControl.Invalidate(rectOld)
                _PaintControl.Invalidate(_ClientRectangle)

                If _LayoutCounter = 0 Then
                    _PaintControl.Update()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Repaints at once unless layout is suspended, in which case ResumeLayout draws later.
    ''' </summary>
    Public Sub Refresh()
        If _PaintControl IsNot Nothing Then
            _PaintControl.Invalidate(_ClientRectangle)
            If _LayoutCounter = 0 Then
                _PaintControl.Update()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fits the editor into the control's client area minus padding, then centres it vertically
    ''' because the setter has replaced the height.
    ''' </summary>
    Public Sub ClientRectangleCalculateFromControl()
        If _PaintControl Is Nothing Then Exit Sub
        With _PaintControl
            Dim rect As Rectangle
            rect = .ClientRectangle
            rect.X += .Padding.Left
            rect.Y += .Padding.Top
            rect.Width -= .Padding.Horizontal
            rect.Height -= .Padding.Vertical
            ClientRectangle = rect
            ' Example: control height 30, padding 2 at top and bottom, line height 16 gives Y = 0
            ' + 2 + ((30 - 4 - 16) >> 1) = 7.
            ClientRectangleArrangeVertical(StringAlignment.Center)
        End With
    End Sub

    ''' <summary>
    ''' Changes only Y and does not invalidate; call Refresh afterwards.
    ''' </summary>
    Public Sub ClientRectangleArrangeVertical(sa As StringAlignment)
        If _PaintControl Is Nothing Then Exit Sub
        With _PaintControl
            Select Case sa
                Case StringAlignment.Near
                    _ClientRectangle.Y = .ClientRectangle.Y + .Padding.Top
                Case StringAlignment.Center
                    _ClientRectangle.Y = .ClientRectangle.Y + .Padding.Top + ((.ClientRectangle.Height - .Padding.Vertical - _ClientRectangle.Height) >> 1)
                Case StringAlignment.Far
                    _ClientRectangle.Y = .ClientRectangle.Y + .ClientRectangle.Height - .Padding.Bottom - _ClientRectangle.Height
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Keeps the anchor and lets SetSelection clamp the new length.
    ''' </summary>
    Public Property SelectionLength() As Integer
        Get
            Return _SelectionLength
        End Get
        Set(value As Integer)
            SetSelection(_SelectionStart, value)
        End Set
    End Property

    ''' <summary>
    ''' Collapses any selection to a caret at the clamped position.
    ''' </summary>
    Public Property SelectionStart() As Integer
        Get
            Return _SelectionStart
        End Get
        Set(value As Integer)
            SetSelectionStart(value)
        End Set
    End Property

    Public Property SelectedText As String
        Get
            ' Reading the property rewrites a negative selection into its positive form, so the
            ' caret moves from the left edge to the right edge of the selection.
            If _SelectionLength < 0 Then
                _SelectionStart += _SelectionLength
                _SelectionLength = Math.Abs(_SelectionLength)
            End If
            Return _Text.ToString(_SelectionStart, _SelectionLength)
        End Get
        Set(value As String)
            ' Selects the first occurrence of the given text; if it is not found, the selection is
            ' left as it was.
            Dim i As Integer = _Text.ToString.IndexOf(value)
            Select Case i
                Case Is <= -1
                    Exit Property
                Case Else
                    SetSelection(i, value.Length)
            End Select
        End Set
    End Property

    Public ReadOnly Property TextLength() As Integer
        Get
            Return _Text.Length
        End Get
    End Property

    Public Property MaxLength() As Integer
        Get
            Return _MaxLength
        End Get
        Set(value As Integer)
            _MaxLength = value
        End Set
    End Property

    ''' <summary>
    ''' Drops references and disposes the shared StringFormat; disposedValue is set even when
    ''' disposing is False.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                _Text = Nothing
                StopCursor()
                _PaintControl = Nothing
                _ActionControl = Nothing
                _Font = Nothing
                _TextDrawing = Nothing
                _TextFormat.Dispose()
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Dispose(True) releases managed resources; SuppressFinalize then tells the runtime no
        ' finalizer run is needed.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    Private Sub _ActionControl_FontChanged(sender As Object, e As EventArgs) Handles _ActionControl.FontChanged
        _Font = _ActionControl.Font
        ' Assigning the rectangle to itself re-measures the line height and scroll state for the
        ' new font.
        ClientRectangle = _ClientRectangle
    End Sub

    ''' <summary>
    ''' Makes the caret visible at once and starts blinking at the system caret interval.
    ''' </summary>
    Private Sub _ActionControl_GotFocus(sender As Object, e As EventArgs) Handles _ActionControl.GotFocus
        oTimer = New Timer
        oTimer.Interval = _BlinkTime
        oTimer.Start()
        _Blink = True
        _PaintControl.Invalidate(_ClientRectangle)
        If _LayoutCounter = 0 Then
            _PaintControl.Update()
        End If
    End Sub

    ''' <summary>
    ''' Does nothing when no timer exists, for example after StopCursor has already run.
    ''' </summary>
    Private Sub _ActionControl_LostFocus(sender As Object, e As EventArgs) Handles _ActionControl.LostFocus
        If oTimer IsNot Nothing Then
            oTimer.Stop()
            oTimer.Dispose()
            oTimer = Nothing
            _Blink = False
            _PaintControl.Invalidate(_ClientRectangle)
            If _LayoutCounter = 0 Then
                _PaintControl.Update()
            End If
        End If
    End Sub

    ' Hält den Cursor an und löst die Tastatur-Handler vom bisherigen PaintControl.
    Private _HandlerControl As Control = Nothing
    ''' <summary>
    ''' _HandlerControl remembers which control currently carries the key handlers, so they are
    ''' removed from that control even after _PaintControl has been reassigned.
    ''' </summary>
    Private Sub StopCursor()
        If oTimer IsNot Nothing Then
            oTimer.Stop()
            oTimer.Dispose()
            oTimer = Nothing
        End If
        _Blink = False
        If _HandlerControl IsNot Nothing Then
            RemoveHandler _HandlerControl.KeyDown, AddressOf _PaintControl_KeyDown
            RemoveHandler _HandlerControl.KeyPress, AddressOf _PaintControl_KeyPress
            RemoveHandler _HandlerControl.PreviewKeyDown, AddressOf _PaintControl_PreviewKeyDown
            _HandlerControl = Nothing
        End If
        _HandlerState = HandlerState.Empty
    End Sub

    ' Hängt die Tastatur-Handler an das PaintControl und übernimmt dessen Fokuszustand in die Darstellung
    ' (All: Paint- und ActionControl sind dasselbe, Difference: sie sind verschieden).
    Private Sub ApplyFocusedStateToDraw(state As HandlerState)
        If _PaintControl Is Nothing Then Exit Sub
        ' Handlers are attached only when they are not already on this control; attaching twice
        ' would process every key twice.
        If _HandlerControl IsNot _PaintControl Then
            AddHandler _PaintControl.KeyDown, AddressOf _PaintControl_KeyDown
            AddHandler _PaintControl.KeyPress, AddressOf _PaintControl_KeyPress
            AddHandler _PaintControl.PreviewKeyDown, AddressOf _PaintControl_PreviewKeyDown
            _HandlerControl = _PaintControl
        End If
        _HandlerState = state
        ' If the action control already has focus, the caret timer starts as if focus had just
        ' arrived.
        If _ActionControl IsNot Nothing AndAlso _ActionControl.Focused Then
            _ActionControl_GotFocus(_ActionControl, EventArgs.Empty)
        Else
            _PaintControl.Invalidate(_ClientRectangle)
        End If
    End Sub

    ''' <summary>
    ''' Xor with True flips the caret state on every tick.
    ''' </summary>
    Private Sub oTimer_Tick(sender As Object, e As EventArgs) Handles oTimer.Tick
        _Blink = _Blink Xor True
        _PaintControl.Invalidate(_ClientRectangle)
        If _LayoutCounter = 0 Then
            _PaintControl.Update()
        End If
    End Sub


    ''' <summary>
    ''' Arrow keys move the caret, which sits at _SelectionStart + _SelectionLength; Shift variants
    ''' keep the anchor and change the length, and Control variants jump by words.
    ''' </summary>
    Private Sub _PaintControl_KeyDown(sender As Object, e As KeyEventArgs)
        _Blink = True
        ' KeyData includes the modifiers, so each combination matches exactly one Case;
        ' Shift+Right does not fall into the plain Right case.
        Select Case e.KeyData
            Case Keys.Space
                e.Handled = True

            Case Keys.Right
                ' Moves one step right from the caret and collapses the selection: start 2 with
                ' length 3 puts the caret at 6, clamped to the text length.
                SetSelectionStart(_SelectionStart + _SelectionLength + 1)
                e.Handled = True

            Case Keys.Right Or Keys.Shift
                SetSelection(_SelectionStart, _SelectionLength + 1)
                e.Handled = True

            ' The start is first moved to the caret so the word search begins at the caret, not at
            ' the anchor.
            Case Keys.Right Or Keys.Control
                _SelectionStart += _SelectionLength
                SetSelectionStart(NextWord(_SelectionStart))
                e.Handled = True

            ' The length is measured from the anchor to the next word start after the caret, so
            ' repeated presses extend word by word.
            Case Keys.Right Or Keys.Control Or Keys.Shift
                _SelectionLength = NextWord(_SelectionStart + _SelectionLength) - _SelectionStart
                SetSelection(_SelectionStart, _SelectionLength)
                e.Handled = True

            Case Keys.Left
                SetSelectionStart(_SelectionStart + _SelectionLength - 1)
                e.Handled = True

            Case Keys.Left Or Keys.Shift
                SetSelection(_SelectionStart, _SelectionLength - 1)
                e.Handled = True

            Case Keys.Left Or Keys.Control
                _SelectionStart += _SelectionLength
                SetSelectionStart(PrevWord(_SelectionStart))
                e.Handled = True

            Case Keys.Left Or Keys.Control Or Keys.Shift
                _SelectionLength = PrevWord(_SelectionStart + _SelectionLength) - _SelectionStart
                SetSelection(_SelectionStart, _SelectionLength)
                e.Handled = True

            Case Keys.Home
                _SelectionLength = 0
                SetSelectionStart(0)
                e.Handled = True

            ' A length of minus the start selects from the anchor back to the beginning of the
            ' text.
            Case Keys.Home Or Keys.Shift
                SetSelection(_SelectionStart, -_SelectionStart)
                e.Handled = True

            Case Keys.End
                SetSelectionStart(_Text.Length)
                e.Handled = True

            Case Keys.End Or Keys.Shift
                SetSelection(_SelectionStart, _Text.Length - _SelectionStart)
                e.Handled = True

            ' Handled is set before the read-only check so the key is swallowed even when editing
            ' is blocked.
            Case Keys.Back
                e.Handled = True
                If _ReadOnly Then Exit Sub
                If SelectionLength <> 0 Then
                    DeleteSelectedText()
                Else
                    ' With no selection, the character before the caret is removed: caret 3
                    ' removes character 2 and leaves the caret at 2.
                    If _SelectionStart > 0 Then
                        _SelectionStart -= 1
                        _Text.Remove(_SelectionStart, 1)
                        SetSelectionStart(_SelectionStart)
                    End If
                End If
                RaiseEvent TextChanged(Me, New EventArgs)
                RaiseEvent ModifiedChanged(Me, New EventArgs)

            Case Keys.Delete
                e.Handled = True
                If _ReadOnly Then Exit Sub
                If SelectionLength <> 0 Then
                    DeleteSelectedText()
                Else
                    If _Text.Length > 0 AndAlso _SelectionStart < _Text.Length Then
                        _Text.Remove(_SelectionStart, 1)
                        SetSelectionStart(_SelectionStart)
                        RaiseEvent TextChanged(Me, New EventArgs)
                        RaiseEvent ModifiedChanged(Me, New EventArgs)
                    End If
                End If

            ' SuppressKeyPress stops the matching KeyPress, so the control character of Ctrl+A is
            ' not handed to OnKeyPress.
            Case Keys.A Or Keys.Control
                e.SuppressKeyPress = True
                SetSelection(0, _Text.Length)

            Case Keys.Insert Or Keys.Control, Keys.C Or Keys.Control
                Copy()

            Case Keys.Insert Or Keys.Shift, Keys.V Or Keys.Control
                Paste()

            Case Keys.Delete Or Keys.Shift, Keys.X Or Keys.Control
                Cut()

            Case Keys.Pause Or Keys.Control
                e.SuppressKeyPress = True

            ' SuppressKeyPress keeps Tab out of OnKeyPress; the host decides what TabLeave means.
            Case Keys.Tab
                e.SuppressKeyPress = True
                RaiseEvent TabLeave(Me, New EventArgs)

        End Select
    End Sub

    ''' <summary>
    ''' Inserts characters with codes above 31 and code 21; other control codes such as backspace
    ''' are left to KeyDown. Overridable so a subclass can filter input.
    ''' </summary>
    Protected Overridable Sub OnKeyPress(e As KeyPressEventArgs)
        Select Case Asc(e.KeyChar)
            Case 21, Is > 31
                e.Handled = True
                If _ReadOnly Then Exit Sub
                ' The selection is deleted first so a typed character replaces it at the new
                ' start.
                DeleteSelectedText()
                _Text.Insert(_SelectionStart, e.KeyChar)
                _SelectionStart += 1
                _Blink = True
                SetSelectionStart(_SelectionStart)
                RaiseEvent TextChanged(Me, New EventArgs)
                RaiseEvent ModifiedChanged(Me, New EventArgs)
        End Select
    End Sub

    Private Sub _PaintControl_KeyPress(sender As Object, e As KeyPressEventArgs)
        OnKeyPress(e)
    End Sub

    ''' <summary>
    ''' Every key except Tab and Shift+Tab is marked as an input key so arrows, Home and End reach
    ''' KeyDown; the Tab keys keep their default focus handling.
    ''' </summary>
    Private Sub _PaintControl_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs)
        Select Case e.KeyData
            Case Keys.Tab

            Case Keys.Tab Or Keys.Shift
                Return

            Case Else
                e.IsInputKey = True

        End Select
    End Sub

    ''' <summary>
    ''' Repaints so the selection highlight, drawn only while focused, disappears.
    ''' </summary>
    Private Sub _PaintControl_LostFocus(sender As Object, e As EventArgs) Handles _PaintControl.LostFocus
        Refresh()
    End Sub

    ''' <summary>
    ''' Paint is skipped while layout is suspended; ResumeLayout redraws once the depth returns to
    ''' zero.
    ''' </summary>
    Private Sub _PaintControl_Paint(sender As Object, e As PaintEventArgs) Handles _PaintControl.Paint
        If _LayoutCounter > 0 Then Exit Sub
        Dim _SelectionEnd As Integer = _SelectionStart + _SelectionLength
        Dim Index As Integer = 0
        With e.Graphics
            .TextContrast = 0
            Dim oState As GraphicsState = .Save
            ' For a forward selection the pieces are [0, start), [start, end) and [end, length);
            ' Index 2 puts the caret at the right edge of the middle piece.
            Select Case _SelectionLength
                Case Is >= 0
                    _TextDrawing(0) = _Text.ToString(0, _SelectionStart)
                    _TextCharacterRanges(0).First = 0
                    _TextCharacterRanges(0).Length = _SelectionStart

                    _TextDrawing(1) = _Text.ToString(_SelectionStart, _SelectionLength)
                    _TextCharacterRanges(1).First = _SelectionStart
                    _TextCharacterRanges(1).Length = _SelectionLength

                    _TextDrawing(2) = _Text.ToString(_SelectionEnd, _Text.Length - _SelectionEnd)
                    _TextCharacterRanges(2).First = _SelectionEnd
                    _TextCharacterRanges(2).Length = _Text.Length - _SelectionEnd
                    Index = 2
                ' For a backward selection the pieces are [0, start+len), [start+len, start) and
                ' [start, length): start 7 with length -3 gives [0,4), [4,7) and [7,...), with the
                ' caret at the left edge of the middle piece.
                Case Is < 0
                    _TextDrawing(0) = _Text.ToString(0, _SelectionStart + _SelectionLength)
                    _TextCharacterRanges(0).First = 0
                    _TextCharacterRanges(0).Length = _SelectionStart + _SelectionLength

                    _TextDrawing(1) = _Text.ToString(_SelectionStart + _SelectionLength, _SelectionStart - (_SelectionStart + _SelectionLength))
                    _TextCharacterRanges(1).First = _SelectionStart + _SelectionLength
                    _TextCharacterRanges(1).Length = _SelectionStart - (_SelectionStart + _SelectionLength)

                    _TextDrawing(2) = _Text.ToString(_SelectionStart, _Text.Length - _SelectionStart)
                    _TextCharacterRanges(2).First = _SelectionStart
                    _TextCharacterRanges(2).Length = _Text.Length - _SelectionStart
                    Index = 1
            End Select

            _TextFormat.SetMeasurableCharacterRanges(_TextCharacterRanges)

            ' Integer.MaxValue as width prevents wrapping, so the text is measured as one line.
            _TextRectangle.Size = .MeasureString(_Text.ToString, _Font, Integer.MaxValue, _TextFormat)

            Dim TextRect As RectangleF = _TextRectangle
            TextRect.Location = PointF.Empty
            Dim MeasureRegions() As Region = .MeasureCharacterRanges(_Text.ToString, _Font, TextRect, _TextFormat)
            Dim Width As Single = 0
            ' The three regions cover the whole text, so their widths add up to the text width.
            For i As Integer = 0 To MeasureRegions.GetUpperBound(0)
                Width += MeasureRegions(i).GetBounds(e.Graphics).Width
            Next
            _TextRectangle.Width = Width
            Dim PointStart As New PointF
            Select Case MeasureRegions.Length
                Case 0
                    PointStart.X = 0
                    PointStart.Y = 0
                    _TextRectangle.X = 0
                Case Else
                    ' With no selection the caret goes at the right edge of the text before it;
                    ' otherwise at the right or left edge of the selection, depending on its
                    ' direction.
                    Select Case _TextDrawing(1).Length
                        Case 0
                            With MeasureRegions(0).GetBounds(e.Graphics)
                                PointStart.X = .X + .Width
                                PointStart.Y = 0
                            End With
                        Case Else
                            PointStart = MeasureRegions(1).GetBounds(e.Graphics).Location
                            If Index = 2 Then
                                PointStart.X += MeasureRegions(1).GetBounds(e.Graphics).Width
                            End If
                    End Select
            End Select

            ' Text narrower than the box is never scrolled; otherwise the offset changes only when
            ' the caret would leave the visible part.
            If _TextRectangle.Width <= _ClientRectangle.Width Then
                _TextRectangle.X = 0
            Else
                ' With the caret at the end of already scrolled text, the text is right-aligned
                ' with a 4-pixel margin.
                If _SelectionEnd = _Text.Length AndAlso _TextRectangle.X < 0 Then
                    _TextRectangle.X = _ClientRectangle.Width - _TextRectangle.Width - 4
                ElseIf PointStart.X > (_ClientRectangle.Width - _TextRectangle.X - 2) Then
                    _TextRectangle.X = _ClientRectangle.Width - CInt(PointStart.X) - 2 - (ClientRectangle.Width >> 2)
                    If _TextRectangle.Width + _TextRectangle.X < _ClientRectangle.Width - 2 Then
                        _TextRectangle.X = _ClientRectangle.Width - _TextRectangle.Width - 4
                    End If
                ElseIf PointStart.X < -_TextRectangle.X Then
                    _TextRectangle.X = -CInt(PointStart.X)
                End If
            End If

            ' After clipping, both translations let the rest of the drawing use text coordinates,
            ' with the scroll offset included.
            .SetClip(_ClientRectangle)
            .TranslateTransform(_ClientRectangle.X, _ClientRectangle.Y)
            .TranslateTransform(_TextRectangle.X, 0)
            ' The highlighted three-piece drawing is used only while focused with a non-empty
            ' selection; otherwise the text is drawn in one call.
            If Not Enabled Then
                .DrawString(_Text.ToString, _Font, SystemBrushes.GrayText, 0, 0)
            ElseIf ((_PaintControl IsNot Nothing AndAlso _PaintControl.Focused) OrElse _
                    (_ActionControl IsNot Nothing AndAlso _ActionControl.Focused)) AndAlso _
                    _TextDrawing(1).Length <> 0 Then

                ' The highlight spans the full line height, not only the glyph box.
                Dim rSelection As Rectangle = Rectangle.Round(MeasureRegions(1).GetBounds(e.Graphics))
                rSelection.Y = 0
                rSelection.Height = _ClientRectangle.Height
                .FillRectangle(_BrushBackColorSelected, rSelection)

                Dim r As RectangleF
                Dim pX As Single
                ' pX, the left edge of the first non-empty piece, is subtracted so the pieces line
                ' up where the single-call path starts its text at 0.
                If _TextDrawing(0).Length > 0 Then
                    r = MeasureRegions(0).GetBounds(e.Graphics)
                    pX = r.X
                ElseIf _TextDrawing(1).Length > 0 Then
                    pX = MeasureRegions(1).GetBounds(e.Graphics).X
                Else
                    pX = MeasureRegions(2).GetBounds(e.Graphics).X
                End If
                .DrawString(_TextDrawing(0), _Font, _BrushForeColor, MeasureRegions(0).GetBounds(e.Graphics).X - pX, 0)
                .DrawString(_TextDrawing(1), _Font, _BrushForeColorSelected, MeasureRegions(1).GetBounds(e.Graphics).X - pX, 0)
                .DrawString(_TextDrawing(2), _Font, _BrushForeColor, MeasureRegions(2).GetBounds(e.Graphics).X - pX, 0)
            Else
                .DrawString(_Text.ToString, _Font, _BrushForeColor, 0, 0)
            End If
            ' The caret is a full-height black line at the computed caret position and ignores
            ' ForeColor.
            If _Blink Then
                .DrawLine(Pens.Black, PointStart.X, 0, PointStart.X, _ClientRectangle.Height)
            End If
            .ResetClip()
            .Restore(oState)
        End With
    End Sub

    ''' <summary>
    ''' Y is forced to the line's middle so only X decides; a click beside the line puts the caret
    ''' at the end if right of the box's left edge, else at 0.
    ''' </summary>
    Private Sub _PaintControl_MouseDown(sender As Object, e As MouseEventArgs) Handles _PaintControl.MouseDown
        Select Case e.Button
            Case MouseButtons.Left
                Dim pt As Point
                pt = e.Location
                _Blink = True
                pt.Y = _ClientRectangle.Y + (_ClientRectangle.Height >> 1)
                If _ClientRectangle.Contains(pt) Then
                    SetSelectionStart(GetCharIndexFromPosition(pt))
                Else
                    Select Case e.X
                        Case Is > _ClientRectangle.X
                            SetSelectionStart(_Text.Length)
                        Case Else
                            SetSelectionStart(0)
                    End Select
                End If
                ' Arms drag selection until MouseUp.
                _MouseSelectionStart = True
        End Select
    End Sub

    Private Sub _PaintControl_MouseUp(sender As Object, e As MouseEventArgs) Handles _PaintControl.MouseUp
        _MouseSelectionStart = False
    End Sub

    ''' <summary>
    ''' DoubleClick carries no coordinates, so the current mouse position is converted to client
    ''' coordinates.
    ''' </summary>
    Private Sub _PaintControl_DoubleClick(sender As Object, e As EventArgs) Handles _PaintControl.DoubleClick
        Dim pt As Point
        Dim index As Integer = 0
        pt = _PaintControl.PointToClient(System.Windows.Forms.Control.MousePosition)
        pt.Y = _ClientRectangle.Y + (_ClientRectangle.Height >> 1)
        If _ClientRectangle.Contains(pt) Then
            index = GetCharIndexFromPosition(pt)
        Else
            Select Case pt.X
                Case Is > _ClientRectangle.X
                    index = _Text.Length
                Case Else
                    index = 0
            End Select
        End If
        ' When index already starts a word, _SelectionStart is left where the preceding MouseDown
        ' placed it.
        If Not StartOfWord(index) Then
            _SelectionStart = PrevWord(index)
        End If

        ' The selection runs to the next word start, so it includes the delimiters after the word.
        _SelectionLength = NextWord(_SelectionStart) - SelectionStart
        SetSelection(_SelectionStart, SelectionLength)
        ' Opens the 1.5-second window in which one more click selects everything.
        _bDoubleClickOutTime = Now.AddMilliseconds(1500)
    End Sub

    Private Sub _PaintControl_Click(sender As Object, e As MouseEventArgs) Handles _PaintControl.MouseClick
        Select Case e.Button
            Case MouseButtons.Left
                ' A click inside the window selects all and clears the deadline so a further click
                ' does not repeat it.
                If System.DateTime.Compare(_bDoubleClickOutTime, Now) > 0 Then
                    _bDoubleClickOutTime = System.DateTime.MinValue
                    SelectAll()
                    Return
                End If

        End Select
    End Sub

    ''' <summary>
    ''' The cursor is saved so MouseMove and MouseLeave can undo the IBeam switch.
    ''' </summary>
    Private Sub _PaintControl_MouseEnter(sender As Object, e As EventArgs) Handles _PaintControl.MouseEnter
        _SaveCursor = _PaintControl.Cursor
    End Sub

    Private Sub _PaintControl_MouseLeave(sender As Object, e As EventArgs) Handles _PaintControl.MouseLeave
        If _SaveCursor IsNot Nothing Then
            _PaintControl.Cursor = _SaveCursor
        End If
        _SaveCursor = Nothing
    End Sub

    ''' <summary>
    ''' Shows an IBeam over the text box and restores the saved cursor outside it, then extends the
    ''' selection while dragging.
    ''' </summary>
    Private Sub _PaintControl_MouseMove(sender As Object, e As MouseEventArgs) Handles _PaintControl.MouseMove
        If _ClientRectangle.Contains(e.Location) Then
            Dim bIBeam As Boolean = _PaintControl.Cursor = Cursors.IBeam
            If bIBeam = False Then
                _PaintControl.Cursor = Cursors.IBeam
            End If
        Else
            If _PaintControl.Cursor = Cursors.IBeam Then
                _PaintControl.Cursor = _SaveCursor
            End If
        End If
        Select Case e.Button
            Case MouseButtons.Left
                If _MouseSelectionStart Then
                    Dim index As Integer
                    Dim pt As Point
                    pt = e.Location
                    pt.Y = _ClientRectangle.Y + (_ClientRectangle.Height >> 1)
                    If _ClientRectangle.Contains(pt) Then
                        index = GetCharIndexFromPosition(pt)
                    Else
                        ' Dragging beside the box scrolls by a quarter of its width on each mouse
                        ' move and hit-tests just inside that edge.
                        Select Case e.X
                            Case Is < _ClientRectangle.X
                                ' An offset of -2 or more counts as fully scrolled left, so it
                                ' snaps to 0 and selects back to the start.
                                If _TextRectangle.X >= -2 Then
                                    _TextRectangle.X = 0
                                    If _SelectionStart + _SelectionLength = 0 Then Return
                                    index = 0
                                    _PaintControl.Invalidate(_ClientRectangle)
                                    If _LayoutCounter = 0 Then
                                        _PaintControl.Update()
                                    End If
                                Else
                                    _TextRectangle.X = _TextRectangle.X + (_ClientRectangle.Width >> 2)
                                    If _TextRectangle.X > 0 Then
                                        _TextRectangle.X = 0
                                    End If

                                    _PaintControl.Invalidate(_ClientRectangle)
                                    If _LayoutCounter = 0 Then
                                        PaintControl.Update()
                                    End If

                                    pt.X = _ClientRectangle.X + 2
                                    index = GetCharIndexFromPosition(pt)
                                End If

                            Case Else
                                ' Nothing happens once the caret is already at the end of the
                                ' text.
                                If _SelectionStart + _SelectionLength = _Text.Length Then Return
                                ' The clamp below keeps the text's end from leaving a gap,
                                ' right-aligning it with a 4-pixel margin.
                                _TextRectangle.X = _TextRectangle.X - (_ClientRectangle.Width >> 2)
                                If _TextRectangle.Width + _TextRectangle.X < (_ClientRectangle.Width - 2) Then
                                    _TextRectangle.X = _ClientRectangle.Width - _TextRectangle.Width - 4
                                End If

                                _PaintControl.Invalidate(_ClientRectangle)
                                If _LayoutCounter = 0 Then
                                    _PaintControl.Update()
                                End If

                                pt.X = _ClientRectangle.X + _ClientRectangle.Width - 2
                                index = GetCharIndexFromPosition(pt)

                        End Select
                    End If
                    ' Dragging right includes the character under the pointer: anchor 3 over
                    ' character 6 gives length 4 (3 to 6); dragging left over character 1 gives
                    ' length -2 (1 to 2).
                    Select Case index
                        Case Is > _SelectionStart
                            SetSelection(_SelectionStart, index - _SelectionStart + 1)
                        Case Else
                            SetSelection(_SelectionStart, index - _SelectionStart)
                    End Select
                End If
        End Select
    End Sub

End Class
