Namespace RenraRia.Dialog.Routinen.DragDropBasics
    Partial Public Class WPDragDropTextBox
        ''' <summary>
        ''' Bereich um die Klickstelle, den die Maus verlassen muss, damit das Ziehen beginnt.
        ''' </summary>
        Protected Overrides Sub DragStart(e As MouseEventArgs)
            Dim dragSize As Size = SystemInformation.DragSize
            _dragBoxFromMouseDown = New Rectangle(New Point(e.X - (dragSize.Width >> 1), e.Y - (dragSize.Height >> 1)), dragSize)
        End Sub
    End Class
End Namespace
