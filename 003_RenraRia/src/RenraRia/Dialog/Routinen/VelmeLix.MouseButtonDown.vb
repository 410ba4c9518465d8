Imports RenraRia.Dialog.Routinen.DragDropBasics

Namespace RenraRia.Dialog.Routinen
Partial Public Class VelmeLix
    ''' <summary>
    ''' Mausklick links bei C/D&amp;D: Zugbereich um die Klickstelle und den Eintrag darunter merken.
    ''' Klick in eine Mehrfachmarkierung: die Markierung bleibt für das Ziehen stehen (die Nachricht geht
    ''' nicht an die Listbox); wird nicht gezogen, markiert HandleMouseButtonUp nur den angeklickten Eintrag.
    ''' </summary>
    Protected Overridable Function HandleMouseButtonDown(ByRef m As Message) As Boolean
        _ClickRectangle = Rectangle.Empty
        _DoubleAction = False
        Dim p As System.Drawing.Point = CType(New LParamMap(m.LParam), System.Drawing.Point)
        Dim index As Integer = IndexFromPoint(p)
        If index < 0 Then
            _dragBoxFromMouseDown = Rectangle.Empty
            _DragListIndex = -1
            Return False
        End If
        Dim dragSize As Size = SystemInformation.DragSize
        _dragBoxFromMouseDown = New Rectangle(New System.Drawing.Point(p.X - (dragSize.Width >> 1), p.Y - (dragSize.Height >> 1)), dragSize)
        _DragListIndex = index
        If SelectedIndices.Count > 1 AndAlso IsPointInSelection(p) Then
            _ClickRectangle = GetItemRectangle(index)
            _ClickMsg = m
            Focus()
            Return True
        End If
        Return False
    End Function
End Class
End Namespace
