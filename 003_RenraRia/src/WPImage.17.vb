Imports System.Runtime.Serialization.Formatters.Binary
Imports Microsoft.WindowsAPICodePack.Shell
Imports AppFunctions


Partial Public Class WPImage
    Inherits UserControl

    Partial Public Class TextFigure
        Inherits FigureItem
        Implements FigureTextClient

        Public Overrides Sub DrawFigure(ByVal h As WPImage, ByVal m As Graphics)


            Using strf As New StringFormat(StringFormatFlags.MeasureTrailingSpaces)

                Dim t As String

                Select Case _Alignment
                    Case 512
                        strf.Alignment = StringAlignment.Center
                        strf.LineAlignment = StringAlignment.Far
                    Case 256
                        strf.Alignment = StringAlignment.Near
                        strf.LineAlignment = StringAlignment.Far
                    Case 1024
                        strf.Alignment = StringAlignment.Far
                        strf.LineAlignment = StringAlignment.Far
                    Case 32
                        strf.Alignment = StringAlignment.Center
                        strf.LineAlignment = StringAlignment.Center
                    Case 16
                        strf.Alignment = StringAlignment.Near
                        strf.LineAlignment = StringAlignment.Center
                    Case 64
                        strf.Alignment = StringAlignment.Far
                        strf.LineAlignment = StringAlignment.Center
                    Case 2
                        strf.Alignment = StringAlignment.Center
                        strf.LineAlignment = StringAlignment.Near
                    Case 1
                        strf.Alignment = StringAlignment.Near
                        strf.LineAlignment = StringAlignment.Near
                    Case 4
                        strf.Alignment = StringAlignment.Far
                        strf.LineAlignment = StringAlignment.Near
                End Select


                If _TextServer Is Nothing Then
                    t = _Text
                Else
                    t = _TextServer.FormattedText(_Text)
                    If _Dimensions.IsEmpty Then
                        _MeasureStringSize = Size.Empty
                    End If
                End If

                If _MeasureStringSize.IsEmpty Then
                    Using f As New Font(_FontFamilyName, _FontSize / m.DpiX * h._BaseItem.VerticalResolution)
                        If _MeasureStringSize.IsEmpty Then
                            _MeasureStringSize = Size.Ceiling(m.MeasureString(t, f, _Dimensions, strf))
                        End If
                    End Using
                End If
                If _RelativeTextSize Then
                    Dim s = m.Save()
                    Dim r = CType(h.RectangleToView(New Rectangle(Point.Round(_Origin), Size.Ceiling(_Dimensions))), RectangleF)

                    Dim zoomF As Single = h.ZoomFactor
                    If zoomF < 0 Then
                        zoomF = h.GetZoomFactor
                    End If
                    m.TranslateTransform(r.X, r.Y)
                    m.RotateTransform(-_Degrees)
                    r.Location = New PointF(-r.Width / 2, -r.Height / 2)
                    If r.Width = 0 Then
                        Select Case _Alignment
                            Case 1, 2, 4
                            Case 16, 32, 64
                                r.Y -= r.Height / 2 'Rahmen  ist verschoben
                            Case 256, 512, 1024
                                r.Y -= r.Height
                        End Select
                    End If
                    m.TranslateTransform(r.Width / 2, r.Height / 2)
                    If _Angle <> 0 Then m.RotateTransform(_Angle)
                    Using fnt2 As New Font(_FontFamilyName, CSng(_FontSize / m.DpiX * h._BaseItem.VerticalResolution * zoomF), _FontStyle), b As New SolidBrush(_TextColor)
                        m.DrawString(t, fnt2, b, r, strf)
                    End Using


                    m.Restore(s)
                ElseIf _Degrees = 0 AndAlso _Angle = 0 Then

                    Using fnt2 As New Font(_FontFamilyName, _FontSize, _FontStyle), b As New SolidBrush(_TextColor)
                        Try
                            m.DrawString(t, fnt2, b, CType(h.RectangleToView(New Rectangle(Point.Round(_Origin), Size.Ceiling(_Dimensions))), RectangleF), strf)
                        Catch ex As ArgumentException
                            Dim txt As New System.Text.StringBuilder
                            ProtokollAppendText(ex.Message & vbNewLine & "Param: " & ex.ParamName)
                            Dim e As IDictionaryEnumerator = ex.Data.GetEnumerator
                            While e.MoveNext
                                Dim item As DictionaryEntry = e.Current
                                ProtokollAppendText(vbTab & item.Key.ToString & vbNewLine & item.Value.ToString)

                            End While
                        Catch ex As Exception
                            ProtokollAppendText(ex.Message)
                        End Try
                    End Using

                Else 'turntext
                    Dim s = m.Save
                    Dim r = CType(h.RectangleToView(New Rectangle(Point.Round(_Origin), Size.Ceiling(_Dimensions))), RectangleF)

                    m.TranslateTransform(r.X + r.Width / 2, r.Y + r.Height / 2)
                    r.Location = New PointF(-r.Width / 2, -r.Height / 2)
                    m.RotateTransform(_Degrees + _Angle)

                    Using fnt2 As New Font(_FontFamilyName, _FontSize), b As New SolidBrush(_TextColor)
                        m.DrawString(t, fnt2, b, r, strf)
                    End Using

                    m.Restore(s)
                End If

            End Using

        End Sub

        Public Overrides Sub DrawSelectedFigure(ByVal h As WPImage, ByVal m As Graphics, ByVal q As Brush, t As Integer)
            Using strf As New StringFormat(StringFormatFlags.MeasureTrailingSpaces)
                Dim x As String
                Select Case _Alignment
                    Case 512
                        strf.Alignment = StringAlignment.Center
                        strf.LineAlignment = StringAlignment.Far
                    Case 256
                        strf.Alignment = StringAlignment.Near
                        strf.LineAlignment = StringAlignment.Far
                    Case 1024
                        strf.Alignment = StringAlignment.Far
                        strf.LineAlignment = StringAlignment.Far
                    Case 32
                        strf.Alignment = StringAlignment.Center
                        strf.LineAlignment = StringAlignment.Center
                    Case 16
                        strf.Alignment = StringAlignment.Near
                        strf.LineAlignment = StringAlignment.Center
                    Case 64
                        strf.Alignment = StringAlignment.Far
                        strf.LineAlignment = StringAlignment.Center
                    Case 2
                        strf.Alignment = StringAlignment.Center
                        strf.LineAlignment = StringAlignment.Near
                    Case 1
                        strf.Alignment = StringAlignment.Near
                        strf.LineAlignment = StringAlignment.Near
                    Case 4
                        strf.Alignment = StringAlignment.Far
                        strf.LineAlignment = StringAlignment.Near
                End Select


                If _TextServer Is Nothing Then
                    x = _Text
                Else
                    x = _TextServer.FormattedText(_Text)
                    If _Dimensions.IsEmpty Then
                        _MeasureStringSize = Size.Empty
                    End If
                End If

                If _MeasureStringSize.IsEmpty Then
                    Using f As New Font(_FontFamilyName, _FontSize / m.DpiX * h._BaseItem.VerticalResolution)
                        _MeasureStringSize = Size.Ceiling(m.MeasureString(x, f, _Dimensions, strf))
                    End Using
                End If
                If String.IsNullOrEmpty(x) Then x = _Name
                If _RelativeTextSize Then
                    Dim s = m.Save
                    Dim r = CType(h.RectangleToView(New Rectangle(Point.Round(_Origin), Size.Ceiling(_Dimensions))), RectangleF)
                    Dim zoomF As Single = h.ZoomFactor
                    If zoomF < 0 Then
                        zoomF = h.GetZoomFactor
                    End If

                    m.TranslateTransform(r.X, r.Y)
                    m.RotateTransform(-_Degrees)
                    r.Location = New PointF(-r.Width / 2, -r.Height / 2)
                    If r.Width = 0 Then
                        Select Case _Alignment
                            Case 1, 2, 4
                            Case 16, 32, 64
                                r.Y -= r.Height / 2 'Rahmen  ist verschoben
                            Case 256, 512, 1024
                                r.Y -= r.Height
                        End Select
                    End If
                    m.TranslateTransform(r.Width / 2, r.Height / 2)
                    If _Angle <> 0 Then m.RotateTransform(_Angle)
                    Using fnt2 As New Font(_FontFamilyName, CSng(_FontSize / m.DpiX * h._BaseItem.VerticalResolution * zoomF), _FontStyle), b As New SolidBrush(_TextColor)
                        m.DrawString(x, fnt2, b, r, strf)
                        Using p As New Pen(q, t)
                            m.DrawRectangle(p, r.X, r.Y, Math.Max(r.Width, 5), r.Height)

                            m.Restore(s)
                            m.DrawRectangle(p, h.RectangleToView(Rectangle.Ceiling(Bounds)))
                            m.DrawString(
                                "Y", New Font(_FontFamilyName, 10), Brushes.Red, CType(h.PointToView(Point.Truncate(_Origin)), PointF),
                                New StringFormat With {
                                    .Alignment = StringAlignment.Center,
                                    .LineAlignment = StringAlignment.Center
                                })
                        End Using
                    End Using


                ElseIf _Degrees = 0 AndAlso _Angle = 0 Then

                    Using fnt2 As New Font(_FontFamilyName, _FontSize), b As New SolidBrush(_TextColor)
                        m.DrawString(x, fnt2, b, CType(h.RectangleToView(New Rectangle(Point.Round(_Origin), Size.Ceiling(_Dimensions))), RectangleF), strf)
                    End Using
                    Using p As New Pen(q, t)
                        m.DrawRectangle(p, h.RectangleToView(New Rectangle(Point.Round(_Origin), Size.Ceiling(_Dimensions))))
                    End Using
                Else 'turntext
                    Dim mm = m.Save

                    Dim r = CType(h.RectangleToView(New Rectangle(Point.Round(_Origin), Size.Ceiling(_Dimensions))), RectangleF)


                    m.TranslateTransform(r.X + r.Width / 2, r.Y + r.Height / 2)
                    r.Location = New PointF(-r.Width / 2, -r.Height / 2)
                    m.RotateTransform(_Degrees + _Angle)

                    Using fnt3 As New Font(_FontFamilyName, _FontSize), b As New SolidBrush(_TextColor)
                        m.DrawString(x, fnt3, b, r, strf)
                    End Using

                    Using p As New Pen(q, t)
                        m.DrawRectangle(p, r.X, r.Y, r.Width, r.Height)
                    End Using
                    m.Restore(mm)
                End If

            End Using
        End Sub
    End Class
End Class
