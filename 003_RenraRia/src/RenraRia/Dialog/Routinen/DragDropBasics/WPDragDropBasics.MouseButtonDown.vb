Imports System.Drawing
Imports System.Windows.Forms

Namespace RenraRia.Dialog.Routinen.DragDropBasics
    Partial Public MustInherit Class WPDragDropBasics
        ''' <summary>
        ''' Klick in den markierten Text: die Markierung bleibt für ein Drag'n Drop stehen (die Nachricht
        ''' geht nicht an das Control). Wird nicht gezogen, setzt HandleMouseButtonUp den Cursor an die Klickstelle.
        ''' </summary>
        Protected Overridable Function HandleMouseButtonDown(ByRef m As Message) As Boolean
            Me._ClickRectangle = Rectangle.Empty
            Me._dragBoxFromMouseDown = Rectangle.Empty
            Dim pt As Point = New LParamMap(m.LParam)
            If Me.SelectionLength > 0 AndAlso Me.InsideClientRect(pt) Then
                Me.DragStart(New MouseEventArgs(MouseButtons.Left, 1, pt.X, pt.Y, 0))
                Me._ClickRectangle = Me._dragBoxFromMouseDown
                Me._ClickMsg = m
                Me._Control.Focus()
                Return True
            End If
            Return False
        End Function
    End Class
End Namespace
