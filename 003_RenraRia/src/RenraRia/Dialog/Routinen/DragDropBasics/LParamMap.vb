Namespace RenraRia.Dialog.Routinen.DragDropBasics
    ''' <summary>
    ''' Mausposition aus dem LParam einer Mausnachricht (X im unteren, Y im oberen Wort, beide mit Vorzeichen).
    ''' </summary>
    Public Structure LParamMap
        Public ReadOnly X As Integer
        Public ReadOnly Y As Integer

        Public Sub New(lParam As IntPtr)
            Dim value As Long = lParam.ToInt64
            X = CInt(value And &HFFFF)
            If X > &H7FFF Then X -= &H10000
            Y = CInt((value >> 16) And &HFFFF)
            If Y > &H7FFF Then Y -= &H10000
        End Sub

        Public Shared Widening Operator CType(p As LParamMap) As System.Drawing.Point
            Return New System.Drawing.Point(p.X, p.Y)
        End Operator
    End Structure
End Namespace
