Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Windows.Forms

Namespace RenraRia.Dialog.Routinen.DragDropBasics
    ''' <summary>
    ''' This is used on any windows drop since no Winforms Controls if needed (e.g. Quick Window).
    ''' INFO: DragAction on Combobox does not work (to late, too deep?). Currently, shown characters would be the starting
    ''' point, not the position were the mouse is.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough>
    Partial Public MustInherit Class WPDragDropBasics : Inherits NativeWindow
#Disable Warning IDE1006 ' Benennungsstile
        Private _Init As Boolean = False
#Enable Warning IDE1006 ' Benennungsstile
#Region "API"
        <DllImport("user32.dll", EntryPoint:="SendMessage")>
        Public Shared Function SendMessage(hWnd As IntPtr, msg As Integer, wParam As IntPtr, lParam As IntPtr) As IntPtr
        End Function
        <DllImport("user32.dll", EntryPoint:="SendMessage", CharSet:=CharSet.Auto, SetLastError:=True)>
        Public Shared Function SendMessage(hWnd As HandleRef, msg As Integer, wParam As Integer, lParam As Integer) As IntPtr
        End Function
#End Region
        Public MustOverride Function GetPositionFromCharIndex(index As Integer) As Point
        Public MustOverride Function GetCharIndexFromPosition(position As Point) As Integer
        Public MustOverride Function SelectedText() As String
        Public MustOverride Property SelectionStart As Integer
        Public MustOverride Property SelectionLength As Integer
        Public MustOverride Sub [Select](start As Integer, length As Integer)
        Public MustOverride ReadOnly Property TextLength As Integer
        Protected MustOverride Sub GetSelectionStartAndLength(<Out> ByRef selStart As Integer, <Out> ByRef selLength As Integer)
        ''' <summary>
        ''' Zwischenspeicher für den Control, der den Drop und den Drag'n Drop auslöst.
        ''' </summary>
        Protected WithEvents _Control As Control
        ''' <summary>
        ''' Bereich in dem ein Klick einen Doppelklick ersetzt
        ''' </summary>
        Protected _ClickRectangle As Rectangle = Rectangle.Empty
        ''' <summary>
        ''' Informationen vorhanden dass Doppelklick, wenn kein Doppelklick, sondern ein Click ausgelöst wurde
        ''' </summary>
        Protected _ClickMsg As Message
        ''' <summary>
        ''' DBLClick wurde ausgeführt
        ''' </summary>
        Protected _DoubleAction As Boolean = False
        ''' <summary>
        ''' Speicher für Selektion aus ausgewählten Text
        ''' </summary>
        Protected _Selection As Point = Point.Empty
        ''' <summary>
        ''' während eines DragEnter/DragLeave-Vorganges wird die Selektion
        ''' entfernt. Die letzte Selektion wird hier zwischengespeichert.
        ''' </summary>
        Protected _DragSaveSelPos As Integer = -1
        Protected _DragSaveSelLength As Integer = 0
        ''' <summary>
        ''' Win DrgagDrop Informationen nur prüfen, wenn Maus im Control ist
        ''' </summary>
        Protected _In As Boolean = False
        ''' <summary>
        ''' Malt den Drag'n Drop Cursor immer neu
        ''' </summary>
        Protected _DragCursorRectangle As Rectangle = Rectangle.Empty
        ''' <summary>
        ''' Control prüfung auf DragDrop erfolgreich?
        ''' </summary>
        Protected _DragActive As Boolean = False
        Protected _dragBoxFromMouseDown As Rectangle = Rectangle.Empty
        Protected _SelectionStart As Integer = -1
        Protected _SelectionLength As Integer = 0

        Protected Sub New(Ctrl As Control)
            If Ctrl Is Nothing Then Throw New ArgumentException("", "")
            _Control = Ctrl
            'WM auf WndProc lemken für die Win-Kontroll Messages
            Me._Control.AllowDrop = True
            Me.AssignHandle(Me._Control.Handle)
            Me._Init = True
        End Sub

        Protected Overrides Sub WndProc(ByRef m As Message)
            'Wenn sich der Text bewegt, existiert der Bereich, der per Mouse-Down gesucht wird nicht mehr

            Select Case m.Msg
                Case WindowsMessages.WM_LBUTTONDOWN
                    Dim handeld As Boolean = Me.HandleMouseButtonDown(m)
                    If handeld Then Exit Sub
                Case WindowsMessages.WM_LBUTTONUP
                    Dim handeld As Boolean = Me.HandleMouseButtonUp(m)
                    If handeld Then Exit Sub
                Case WindowsMessages.WM_LBUTTONDBLCLK
                    Dim handeld As Boolean = Me.HandleMouseDoubleClick(m)
                    If handeld Then Exit Sub
            End Select
            MyBase.WndProc(m)

            If Not Me._In Then Exit Sub
            Select Case CType(m.Msg, WindowsMessages)
                Case WindowsMessages.WM_PAINT
                    '*** 0x0FH -> kommt erst am Schluß!
                    '***https://msdn.microsoft.com/de-de/library/windows/desktop/ms632621(v=vs.85).aspx
                    Me.PaintDragCursor(m.HWnd)
            End Select

        End Sub
        Protected Overrides Sub OnHandleChange()
            If Me.Handle.ToInt64 = 0 Then
                If Me._Control.IsHandleCreated Then Me.AssignHandle(Me._Control.Handle)
            End If
            MyBase.OnHandleChange()
        End Sub
        ''' <summary>
        ''' Welche Stelle wurde angeklickt:
        ''' 1. Doppelklick. Es wird der komplette Bereich mit VisualStyles gezeichnet, d.h.
        ''' wird der Bereich angeklickt, wird ein Doppelklick mit diesen Bereich ausgeführt
        ''' (wird bei DragStart ausgewertet)
        ''' </summary>
        Protected Overridable Function HandleMouseDoubleClick(ByRef m As Message) As Boolean


            Me._dragBoxFromMouseDown = Rectangle.Empty
            'selection speichern!!!
            Me.GetSelectionStartAndLength(Me._Selection.X, Me._Selection.Y)

            Me._DoubleAction = True
            Return False
        End Function
        ''' <summary>
        ''' Aufheben der Click-Bereiche
        ''' </summary>
        Protected Overridable Function HandleMouseButtonUp(ByRef m As Message) As Boolean
            If Me._ClickRectangle = Rectangle.Empty Then Exit Function
            Dim pt As LParamMap
            pt = New LParamMap(m.LParam)
            Dim _point As Point = pt
            If Me._ClickRectangle.Contains(_point) Then
                Dim charIndex As Integer = Me.GetCharIndexFromPosition(_point)
                Select Case charIndex
                    Case 65535
                        Me.Select(Me.TextLength, 0)
                    Case Else
                        'Direkt danach wird der Cursor links von einem Char gesetzt,
                        'wenn angeklickt wird. ist das nicht erwünscht, kann hier was eingefügt werden.
                        Me.Select(charIndex + 1, 0)
                End Select
            End If
        End Function

        Protected Overridable Function PaintDragCursor(ByRef hwnd As IntPtr) As Boolean
            If Me._DragCursorRectangle.IsEmpty Then Exit Function
            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromHwnd(hwnd)
                g.FillRectangle(Brushes.Black, Me._DragCursorRectangle)
            End Using
            Return False
        End Function
        ''' <summary>
        ''' Konvertiert einen Point-Struct in einen Int
        ''' </summary>
        Public Shared Function GetMousePos(pos As Integer) As Point
            Dim res As Point = Nothing
            res.X = pos And (65535 >> 1)
            If pos And &H8000 Then res.X -= &H8000
            res.Y = pos >> 16
            Return res
        End Function

        ''' <summary>
        ''' Liegt der angeklickte Bereich im Bereich des Text? oder Anderer Bereich, der in
        ''' Window (Quick Window) belegt ist.
        ''' Wird bei MouseDown ausgeführt
        ''' </summary>
        Protected Function InsideClientRect(pos As Point) As Boolean
            If Me._Control.ClientRectangle.Contains(pos) Then
                Dim charIndex As Integer = Me.GetCharIndexFromPosition(pos)
                Select Case charIndex
                    Case 65535
                        Return False
                    Case Else
                        Dim selStart As Integer
                        Dim selLength As Integer
                        Me.GetSelectionStartAndLength(selStart, selLength)
                        selLength = selLength + selStart - 1
                        If selLength >= selStart Then
                            If charIndex < selStart Then Return False
                            If charIndex > selLength Then Return False
                        Else
                            If charIndex > selStart Then Return False
                            If charIndex < selLength Then Return False
                        End If
                End Select
                Return True
            End If
        End Function
        ''' <summary>
        ''' DragDrop
        ''' </summary>
        Private Sub _Control_DragDrop(sender As Object, e As DragEventArgs) Handles _Control.DragDrop

            Dim result As Boolean = Me.DragAction(DirectCast(sender, Control), e)
            If Not result Then Exit Sub
            Me.OnDragDrop(e)
        End Sub

        Protected MustOverride Sub OnDragDrop(e As DragEventArgs)
        Protected MustOverride Function DragAction(target As Control, e As DragEventArgs) As Boolean
        Protected MustOverride Sub DragStart(e As MouseEventArgs)
        ''' <summary>
        ''' Cursor greift per Drag'n Drop in den Bereich ein. In der Regel hier und Überall die selben Vorgänge
        ''' </summary>
        Private Sub _Control_DragEnter(sender As Object, e As DragEventArgs) Handles _Control.DragEnter
            Me.OnDragEnter(e)
        End Sub

        Protected Overridable Sub OnDragEnter(e As DragEventArgs)
            Me._In = True
            Me.GetSelectionStartAndLength(Me._DragSaveSelPos, Me._DragSaveSelLength)

            'Absenden an Control
            Me.DragAction(Me._Control, e)
        End Sub

        Private Sub _Control_DragLeave(sender As Object, e As EventArgs) Handles _Control.DragLeave
            Me.OnDragLeave(e)
        End Sub
        Protected Overridable Sub OnDragLeave(e As EventArgs)
            '**** Ist der MausCursor innerhalb oder außerhalb, wird hier ausgeführt
            'index wird per Drag'n Drop aufgebaut und auch abgebaut. Wer als erstes Rein geht, setzt,
            'wer als letztes raus geht, setzt es zurück.
            'https://msdn.microsoft.com/de-de/library/windows/apps/xaml/Windows.UI.Xaml.Controls.WebView.DragLeave
            'Das raus gehn findet unmittelbar vor Drop statt. also muß hier eine Zwischenlösung als Option eingebaut 
            'werden.
            Me._In = False 'this makes this point, se above point one step earlier.
            Select Case Me._DragSaveSelPos
                Case Is > -1
                    If TypeOf Me._Control Is System.Windows.Forms.ComboBox Then
                        Me.Select(Me._DragSaveSelPos, Me._DragSaveSelLength)
                    End If
                    Me._DragSaveSelPos = -1
                    Me._DragSaveSelLength = 0
            End Select

            If Not Me._DragCursorRectangle.IsEmpty Then
                Me._Control.Invalidate(Me._DragCursorRectangle)
                Me._DragCursorRectangle = Rectangle.Empty
                Me._Control.Update()
            End If
        End Sub
        Private Sub _Control_DragOver(sender As Object, e As DragEventArgs) Handles _Control.DragOver
            Me.OnDragOver(e)
        End Sub

        Protected Overridable Sub OnDragOver(e As DragEventArgs)
            Me.DragAction(Me._Control, e)
        End Sub
        Private Sub _Control_MouseUp(sender As Object, e As MouseEventArgs) Handles _Control.MouseUp
            Me.OnMouseUp(e)
        End Sub

        Protected Overridable Sub OnMouseUp(e As MouseEventArgs)
            Me._dragBoxFromMouseDown = Rectangle.Empty
            'Selektion nur mouseUp? Scheint so, Access Rel_Str wird inmer was ausgesucht.
            If Me._DoubleAction Then
                Select Case Me.SelectionLength()
                    Case 0
                        Me.Select(Me._Selection.X, Me._Selection.Y)
                End Select
                Me._DoubleAction = False
                Me._Selection = Point.Empty
            End If
        End Sub

        Private Sub _Control_MouseEnter(sender As Object, e As EventArgs) Handles _Control.MouseEnter
            Me.OnMouseEnter(True, e)
        End Sub

        Protected Overridable Sub OnMouseEnter(r As Boolean, e As EventArgs)
        End Sub
        Private Sub _Control_MouseLeave(sender As Object, e As EventArgs) Handles _Control.MouseLeave
            Me.OnMouseLeave(True, e)
        End Sub
        Protected Overridable Sub OnMouseLeave(r As Boolean, e As EventArgs)
            Me._dragBoxFromMouseDown = Rectangle.Empty

            If Not Me._DragCursorRectangle.IsEmpty Then
                Me._Control.Invalidate(Me._DragCursorRectangle)
                Me._DragCursorRectangle = Rectangle.Empty
                Me._Control.Update()
            End If

        End Sub
        Private Sub _Control_MouseDown(sender As Object, e As MouseEventArgs) Handles _Control.MouseDown
            Me.OnMouseDown(e)
        End Sub

        Protected Overridable Sub OnMouseDown(e As MouseEventArgs)

        End Sub
        Private Sub _Control_MouseMove(sender As Object, e As MouseEventArgs) Handles _Control.MouseMove
            Me.OnMouseMove(e)
        End Sub

        Protected MustOverride Sub OnMouseMove(e As MouseEventArgs)

        Public Overridable Function GetCharFromPosition(pt As Point) As Char
            Dim str As String = Me._Control.Text
            Dim I As Integer = Me.GetCharIndexFromPosition(pt)
            Select Case I
                Case 0 To Integer.MaxValue
                    If I >= str.Length Then Return Nothing
                    Return str(I)
                Case Else
                    Return Nothing
            End Select
        End Function
#Region "MACROS"
        Public Shared Function HIWORD(x As Integer) As Integer
            Return ((x >> 16) And &HFFFF)
        End Function
        Public Shared Function HIWORD(x As IntPtr) As Integer
            Return ((CInt(CLng(x) << 32 >> 32) >> 16) And &HFFFF)
        End Function
        Public Shared Function LOWORD(x As Integer) As Integer
            Return (x And &HFFFF)
        End Function
        Public Shared Function LOWORD(x As IntPtr) As Integer
            Return (CInt(CLng(x) << 32 >> 32) And &HFFFF)
        End Function
        Public Shared Function MAKELONG(a As Integer, b As Integer) As Integer
            Return (b << 16) Or (a And &HFFFF)
        End Function
        Public Shared Function SignedHIWORD(x As IntPtr) As Integer
            Return SignedHIWORD(CInt(CLng(x) << 32 >> 32))
        End Function
        Public Shared Function SignedLOWORD(x As IntPtr) As Integer
            Return SignedLOWORD(CInt(CLng(x) << 32 >> 32))
        End Function
        Public Shared Function SignedHIWORD(x As Integer) As Integer
            Return x >> 16
        End Function
        Public Shared Function SignedLOWORD(x As Integer) As Integer
            Return (x << 16) >> 16
        End Function
#End Region


        Private Sub _Control_HandleDestroyed(sender As Object, e As EventArgs) Handles _Control.HandleDestroyed
            Me.ReleaseHandle()
        End Sub

        Private Sub _Control_HandleCreated(sender As Object, e As EventArgs) Handles _Control.HandleCreated
            If Me._Init Then Me.AssignHandle(Me._Control.Handle)
        End Sub

    End Class
End Namespace
