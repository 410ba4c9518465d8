' Handles keyboard input for the image control. Escape cancels a frame that is being drawn or
' clears the current selection. Tab and Shift+Tab move the selection forward or backward through
' figures that are not read-only, wrapping at either end. Key events from the action button and
' both scroll bars are sent to the control's own OnKeyDown and OnKeyUp, so the same keys work
' whichever of those children has focus. A timer that stops itself on its first tick gives focus
' back to the control.
Partial Public Class WPImage
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on _FocusTimer_Tick binds to whatever timer
    ''' instance is assigned to this field.
    ''' </summary>
    Protected WithEvents _FocusTimer As Timer

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        Select Case e.KeyData
            Case Keys.Escape
                ' What Escape does depends on the current mouse action: during FrameDraw it throws
                ' away the frame being drawn, and otherwise it only deselects.
                Select Case Me._ActionType
                    Case MouseActionType.FrameDraw
                        ' The frame is captured before SetCurrentFrameToNothing clears
                        ' _CurrentFrame, so the half-drawn figure can still be removed from
                        ' _Figures afterwards.
                        Dim fi = Me._CurrentFrame

                        If Not Me._CurrentFrame Is Nothing Then
                            Me._ActionType = MouseActionType.Move
                            Me.SetCurrentFrameToNothing(True, EventSource.KeyDown)

                            Me._Figures.Remove(fi)
                            e.Handled = True
                            e.SuppressKeyPress = True

                            Me.Invalidate()
                            ' Invalidate only queues a repaint; Update forces it to happen at
                            ' once, and is skipped while _UpdateCount is not zero.
                            If Me._UpdateCount = 0 Then
                                Me.Update()
                            End If
                        End If

                    Case Else
                        ' The key is marked handled only when there was a selection to clear, but
                        ' SetCurrentFrameToNothing runs either way.
                        If Not Me._CurrentFrame Is Nothing Then
                            e.Handled = True
                            e.SuppressKeyPress = True
                        End If

                        SetCurrentFrameToNothing(True, EventSource.KeyDown)
                        Me.Invalidate()
                        If Me._UpdateCount = 0 Then
                            Me.Update()
                        End If
                End Select

            Case Keys.Tab
                If Not _CurrentFrame Is Nothing Then
                    ' An index of -1 means the current frame is not a direct member of _Figures,
                    ' so the search moves on to the list returned by GetAllFigures.
                    Dim idx = Me._Figures.IndexOf(Me._CurrentFrame)

                    If idx = -1 Then
                        Dim t = Me.GetAllFigures()
                        idx = t.IndexOf(Me._CurrentFrame)

                        If idx = -1 Then
                            ' The frame is in neither list, so the first figure in _Figures that
                            ' is not read-only is selected. If there is no such figure, nothing
                            ' changes.
                            For n = 0 To Me._Figures.Count - 1

                                If Me._Figures(n).ReadOnly = False Then
                                    Me.SelectFigure(Me._Figures(n), EventSource.KeyDown, True)

                                    Exit For
                                End If
                            Next
                        Else
                            ' The flag becomes True only when a figure that is not read-only has
                            ' actually been selected. It decides whether the wrap-around pass from
                            ' the start is needed.
                            Dim isFoundReadOnlyF As Boolean = False
                            ' Searches after idx, then wraps from 0 to idx-1, and never reselects
                            ' the current figure. With four figures, idx 2 and figure 3 read-only,
                            ' the first pass finds nothing and the wrap selects figure 0.
                            For n = idx + 1 To t.Count - 1

                                If t(n).ReadOnly = False Then
                                    Me.SelectFigure(t(n), EventSource.KeyDown, True)
                                    isFoundReadOnlyF = True

                                    Exit For
                                End If
                            Next
                            If Not isFoundReadOnlyF Then
                                For n = 0 To idx - 1

                                    If t(n).ReadOnly = False Then
                                        Me.SelectFigure(t(n), EventSource.KeyDown, True)
                                        isFoundReadOnlyF = True

                                        Exit For
                                    End If
                                Next
                            End If
                        End If
                    Else
                        Dim isFoundReadOnlyB As Boolean = False
                        For n = idx + 1 To Me._Figures.Count - 1

                            If Me._Figures(n).ReadOnly = False Then
                                Me.SelectFigure(Me._Figures(n), EventSource.KeyDown, True)
                                isFoundReadOnlyB = True

                                Exit For
                            End If
                        Next
                        If Not isFoundReadOnlyB Then
                            For n = 0 To idx - 1

                                If Me._Figures(n).ReadOnly = False Then
                                    Me.SelectFigure(Me._Figures(n), EventSource.KeyDown, True)
                                    isFoundReadOnlyB = True

                                    Exit For
                                End If
                            Next
                        End If
                    End If

                    ' Tab is consumed whenever a frame is selected, even when every other figure
                    ' is read-only and the selection stays the same.
                    e.Handled = True
                    e.SuppressKeyPress = True

                End If

            ' Mirrors Tab in reverse. It searches from idx-1 down to 0, then wraps from the last
            ' figure down to idx+1. With four figures, idx 1 and figure 0 read-only, figure 3 is
            ' selected.
            Case Keys.Shift Or Keys.Tab
                If Not _CurrentFrame Is Nothing Then
                    Dim idx = Me._Figures.IndexOf(Me._CurrentFrame)

                    If idx = -1 Then
                        Dim t = Me.GetAllFigures()
                        idx = t.IndexOf(Me._CurrentFrame)

                        If idx = -1 Then
                            ' The frame is in neither list, so the last figure in _Figures that is
                            ' not read-only is selected.
                            For n = Me._Figures.Count - 1 To 0 Step -1

                                If Me._Figures(n).ReadOnly = False Then
                                    Me.SelectFigure(Me._Figures(n), EventSource.KeyDown, True)

                                    Exit For
                                End If
                            Next
                        Else
                            Dim isFoundReadOnlyF As Boolean = False
                            For n = idx - 1 To 0 Step -1

                                If t(n).ReadOnly = False Then
                                    Me.SelectFigure(t(n), EventSource.KeyDown, True)
                                    isFoundReadOnlyF = True

                                    Exit For
                                End If
                            Next
                            If Not isFoundReadOnlyF Then
                                For n = t.Count - 1 To idx + 1 Step -1

                                    If t(n).ReadOnly = False Then
                                        Me.SelectFigure(t(n), EventSource.KeyDown, True)
                                        isFoundReadOnlyF = True

                                        Exit For
                                    End If
                                Next
                            End If
                        End If
                    Else
                        Dim isFoundReadOnlyB As Boolean = False
                        For n = idx - 1 To 0 Step -1

                            If Me._Figures(n).ReadOnly = False Then
                                Me.SelectFigure(Me._Figures(n), EventSource.KeyDown, True)
                                isFoundReadOnlyB = True

                                Exit For
                            End If
                        Next
                        If Not isFoundReadOnlyB Then
                            For n = Me._Figures.Count - 1 To idx + 1 Step -1

                                If Me._Figures(n).ReadOnly = False Then
                                    Me.SelectFigure(Me._Figures(n), EventSource.KeyDown, True)
                                    isFoundReadOnlyB = True

                                    Exit For
                                End If
                            Next
                        End If
                    End If

                    e.Handled = True
                    e.SuppressKeyPress = True

                End If

        End Select

        ' The base handler runs for every key, including ones handled above, so KeyDown
        ' subscribers still receive the event with Handled already set.
        MyBase.OnKeyDown(e)
    End Sub
    Private Sub High_KeyDown(sender As Object, e As KeyEventArgs) Handles _
                btnAktion.KeyDown, VScrollBar.KeyDown, HScrollBar.KeyDown
        ' The child's own event args are passed on, so setting Handled here also applies to the
        ' child's event.
        Me.OnKeyDown(e)
    End Sub
    Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
        ' Adds nothing to the base behaviour; it exists so High_KeyUp can forward through the same
        ' path as key-down.
        MyBase.OnKeyUp(e)
    End Sub
    Private Sub High_KeyUp(sender As Object, e As KeyEventArgs) Handles _
                btnAktion.KeyUp, VScrollBar.KeyUp, HScrollBar.KeyUp
        Me.OnKeyUp(e)
    End Sub

    Private Sub _FocusTimer_Tick(sender As Object, e As EventArgs) Handles _FocusTimer.Tick
        ' Stopping and disposing on the first tick means the timer fires only once.
        Me._FocusTimer.Stop()
        Me._FocusTimer.Dispose()
        Me._FocusTimer.Stop()

        ' Gives keyboard focus back to the control once the timer has fired, so the key handling
        ' above receives keys again.
        Me.Focus()
    End Sub
End Class
