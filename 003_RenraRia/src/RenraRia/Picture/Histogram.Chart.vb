Namespace RenraRia.Picture

    Partial Public Class Histogram

        ''' <summary>
        ''' The curve of the bins StartIdx..EndIdx of Values over a Width x Height area, the highest
        ''' value AMax at the top. Closed adds the two bottom corners, so the curve can be filled.
        ''' Returns Nothing for a channel that has not been measured.
        ''' </summary>
        Private Function CreateChartArray(Width As Integer, Height As Integer, Values() As Integer, AMax As Integer, Closed As Boolean, StartIdx As Integer, EndIdx As Integer) As PointF()
            If Values Is Nothing OrElse EndIdx <= StartIdx Then Return Nothing
            Dim Points As New List(Of PointF)
            Dim StepX As Single = CSng((Width - 1) / (EndIdx - StartIdx))
            Dim ScaleY As Single = If(AMax > 0, CSng((Height - 1) / AMax), 0.0F)
            If Closed Then Points.Add(New PointF(0, Height - 1))
            For i As Integer = StartIdx To EndIdx
                Points.Add(New PointF((i - StartIdx) * StepX, Height - 1 - Values(i) * ScaleY))
            Next
            If Closed Then Points.Add(New PointF(Width - 1, Height - 1))
            Return Points.ToArray
        End Function

    End Class

End Namespace
