' Adds a text filter to the PictureInfo grid: rows whose cells do not contain the typed text are
' hidden, within groups that start at header rows, which can be open or closed. The nested
' GridFilter owns a panel that holds the filter text box and a small delete button drawn as a red
' cross. Mouse and focus handlers only record a visual state in fields, and the Paint handlers
' read those fields when drawing. Text changes pass several guard flags before reaching Filter. An
' emptied box, the delete button, F3 and Escape all call ToggleFilterTextBox.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports SoldeLio
Imports RenraRia.Imaging
Imports RenraRia.Localization
Namespace Global
Partial Public Class PictureInfo
  Inherits System.Windows.Forms.UserControl
#If False Then ' repeat: declared in another file of this class
  Implements RenraRia.Initialization.Initable, Localization.ILocalizationResource
#End If

  Partial Private Class GridFilter
    Implements IDisposable

#If False Then ' repeat: declared in another file of this class
    Protected _FilterTextBoxVisible As Boolean
    Friend _Filtertext As String
    Private _SendKeys As Boolean
    Private _FilterIntern As Boolean
    Private _IsDisposed As Boolean
#End If

    ''' <summary>
    ''' Walks every grid row once, tracking which header group the row belongs to, and sets row
    ''' visibility only for rows under an open header.
    ''' </summary>
    Public Sub Filter(ByVal h As String)
      _Filtertext = h
      ' _Filtertext keeps the text as typed, while matching uses a lowercased copy so the
      ' comparison ignores case.
      h = h.ToLower

      ' Tracks whether the latest header row seen is open. It starts False, so rows that come
      ' before any header are skipped.
      Dim ii As Boolean = False

      Try
        ' Layout is suspended during the bulk visibility changes, and the Finally block resumes it
        ' even if a cell throws.
        _Grid.SuspendLayout()

        For i = 0 To _Grid.RowCount - 1
          Dim dr As DataGridViewRow = _Grid.Rows(i)

          ' A header row is one whose first cell's Tag is a HeaderItems. Its Open flag decides
          ' whether the rows below it, up to the next header, are filtered.
          Dim hi As HeaderItems = TryCast(dr.Cells(0).Tag, HeaderItems)
          If hi IsNot Nothing Then
            Dim hitag As HeaderItems = CType(dr.Cells(0).Tag, HeaderItems)
            ii = hitag.Open

          ElseIf Not ii Then
            ' Rows under a closed header are left with whatever Visible value they already had.
            Continue For

          Else
            With dr
              ' Each non-matching cell sets Visible False, and the first match sets True and
              ' stops. So the row ends visible exactly when some cell matches. Example: h "ab"
              ' with cells "x" and "Abc" gives False, then True. An empty h matches every cell.
              For c As Integer = 0 To .Cells.Count - 1
                Dim cv As String = .Cells(c).FormattedValue.ToString.ToLower
                If cv.Contains(h) Then
                  dr.Visible = True
                  Exit For

                Else
                  dr.Visible = False
                End If
              Next
            End With
          End If
        Next

      Finally
        _Grid.ResumeLayout()
      End Try
    End Sub


#Region "Filter "


#If False Then ' repeat: declared in another file of this class
    Private WithEvents _FilterDelButton As Button
    Private _FilterDelButtonState As VisualStyles.PushButtonState
#End If
    ''' <summary>
    ''' Clicking the cross calls the same toggle as F3 and Escape.
    ''' </summary>
    Private Sub _FilterDelButton_Click(sender As Object, e As EventArgs) Handles _FilterDelButton.Click
      ToggleFilterTextBox()
    End Sub
    Private Sub _FilterDelButton_MouseHover(sender As Object, e As EventArgs) Handles _FilterDelButton.MouseHover
      ' Hovering while the left button is held shows the pressed look, otherwise the hot look.
      Select Case Control.MouseButtons
        Case MouseButtons.Left
          _FilterDelButtonState = VisualStyles.PushButtonState.Pressed

        Case Else
          _FilterDelButtonState = VisualStyles.PushButtonState.Hot
      End Select
    End Sub
    Private Sub _FilterDelButton_Paint(sender As Object, e As PaintEventArgs) Handles _FilterDelButton.Paint
      ' Shrinks the client area by 4 on each side to get the cross bounds. For example, a 20x20
      ' button gives a 12x12 box at (4,4).
      Dim dr As Rectangle = Rectangle.Inflate(_FilterDelButton.ClientRectangle, -4, -4)

      ' In the pressed state the cross shifts one pixel down and right.
      If _FilterDelButtonState = VisualStyles.PushButtonState.Pressed Then
        dr.X += 1
        dr.Y += 1
      End If

      e.Graphics.CompositingQuality = CompositingQuality.HighQuality
      ' A focused button always shows its frame. In the Normal state only the parent background is
      ' painted, so the button looks flat until it is hovered.
      If _FilterDelButton.Focused Then
        ButtonRenderer.DrawButton(e.Graphics, _FilterDelButton.ClientRectangle, _FilterDelButtonState)

      ElseIf _FilterDelButtonState = VisualStyles.PushButtonState.Normal Then
        ButtonRenderer.DrawParentBackground(e.Graphics, _FilterDelButton.ClientRectangle, _FilterDelButton)

      Else
        ButtonRenderer.DrawButton(e.Graphics, _FilterDelButton.ClientRectangle, _FilterDelButtonState)
      End If


      ' Each diagonal is drawn as a 2-pixel red line with a 1-pixel maroon line on top, giving a
      ' maroon core with red edges.
      Using p As New Pen(Color.Red, 2)
        e.Graphics.DrawLine(p, dr.X, dr.Y, dr.Right - 1, dr.Bottom - 1)
        e.Graphics.DrawLine(Pens.Maroon, dr.X, dr.Y, dr.Right - 1, dr.Bottom - 1)
        e.Graphics.DrawLine(p, dr.X, dr.Bottom - 1, dr.Right - 1, dr.Y)
        e.Graphics.DrawLine(Pens.Maroon, dr.X, dr.Bottom - 1, dr.Right - 1, dr.Y)
      End Using
    End Sub
    Private Sub _FilterDelButton_MouseEnter(sender As Object, e As EventArgs) Handles _FilterDelButton.MouseEnter
      Select Case Control.MouseButtons
        Case MouseButtons.Left
          Me._FilterDelButtonState = VisualStyles.PushButtonState.Pressed

        Case Else
          _FilterDelButtonState = VisualStyles.PushButtonState.Hot
      End Select
    End Sub
    Private Sub _FilterDelButton_MouseLeave(sender As Object, e As EventArgs) Handles _FilterDelButton.MouseLeave
      _FilterDelButtonState = VisualStyles.PushButtonState.Normal
    End Sub
    Private Sub _FilterDelButton_MouseDown(sender As Object, e As MouseEventArgs) Handles _FilterDelButton.MouseDown
      _FilterDelButtonState = VisualStyles.PushButtonState.Pressed
    End Sub
    Private Sub _FilterDelButton_MouseMove(sender As Object, e As MouseEventArgs) Handles _FilterDelButton.MouseMove
      ' Dragging outside the button while pressed drops it to Normal, and moving back inside
      ' restores Pressed or Hot.
      If _FilterDelButton.DisplayRectangle.Contains(e.Location) Then
        If e.Button = MouseButtons.Left Then
          _FilterDelButtonState = VisualStyles.PushButtonState.Pressed
        Else
          _FilterDelButtonState = VisualStyles.PushButtonState.Hot
        End If
      Else
        _FilterDelButtonState = VisualStyles.PushButtonState.Normal
      End If
    End Sub
    Private Sub _FilterDelButton_MouseUp(sender As Object, e As MouseEventArgs) Handles _FilterDelButton.MouseUp
      If _FilterDelButton.DisplayRectangle.Contains(e.Location) Then
        _FilterDelButtonState = VisualStyles.PushButtonState.Hot
      Else
        _FilterDelButtonState = VisualStyles.PushButtonState.Normal
      End If
    End Sub
#If False Then ' repeat: declared in another file of this class
    Protected WithEvents _FilterTextBox As TextBox
    Private _TextboxState As VisualStyles.TextBoxState
#End If

#If False Then ' repeat: declared in another file of this class
    Private WithEvents _Panel As Panel
#End If
    ''' <summary>
    ''' The panel draws a themed text box frame around the borderless inner text box, using the
    ''' state the focus and mouse handlers set.
    ''' </summary>
    Private Sub Panel_Paint(sender As Object, e As PaintEventArgs) Handles _Panel.Paint
      TextBoxRenderer.DrawTextBox(e.Graphics, _Panel.ClientRectangle, _TextboxState)
    End Sub
    Private Sub Panel_Resize(sender As Object, e As EventArgs) Handles _Panel.Resize
      ' Sizes the text box so that it, the button and the gaps fit the panel. For example, a panel
      ' 200 wide with a text box 20 high gives a width of 200-3-20-3-4-3 = 167. The button is then
      ' placed 3 pixels past the text box.
      _FilterTextBox.Width = _Panel.Width - 3 - _FilterTextBox.Height - 3 - 4 - 3
      _FilterDelButton.Left = _FilterTextBox.Left + _FilterTextBox.Width + 3
      _Panel.Invalidate()
      _FilterDelButton.Invalidate()
    End Sub

#If False Then ' repeat: declared in another file of this class
    Private WithEvents _Grid As DataGridView
#End If
    Private Sub _FilterTextBox_Enter(sender As Object, e As EventArgs) Handles _FilterTextBox.Enter
      _TextboxState = VisualStyles.TextBoxState.Selected
      _Panel.Invalidate()
    End Sub
    Private Sub _FilterTextBox_GotFocus(sender As Object, e As EventArgs) Handles _FilterTextBox.GotFocus
      _TextboxState = VisualStyles.TextBoxState.Selected
      _Panel.Invalidate()
    End Sub
    Private Sub _FilterTextBox_KeyDown(sender As Object, e As KeyEventArgs) Handles _FilterTextBox.KeyDown
      ' SuppressKeyPress keeps F3 and Escape from reaching the text box as input after they toggle
      ' the filter.
      Select Case e.KeyData
        Case Keys.F3
          e.SuppressKeyPress = True
          ToggleFilterTextBox()

        Case Keys.Escape
          e.SuppressKeyPress = True
          ToggleFilterTextBox()
      End Select
    End Sub
    Private Sub _FilterTextBox_Leave(sender As Object, e As EventArgs) Handles _FilterTextBox.Leave
      _TextboxState = VisualStyles.TextBoxState.Normal
      _Panel.Invalidate()
    End Sub
    Private Sub _FilterTextBox_LostFocus(sender As Object, e As EventArgs) Handles _FilterTextBox.LostFocus
      _TextboxState = VisualStyles.TextBoxState.Normal
      _Panel.Invalidate()
    End Sub
    ''' <summary>
    ''' Shared by the text box and the panel, so hovering over either one highlights the frame.
    ''' </summary>
    Private Sub _FilterTextBox_MouseEnter(sender As Object, e As EventArgs) Handles _FilterTextBox.MouseEnter, _Panel.MouseEnter
      _TextboxState = VisualStyles.TextBoxState.Hot
      _Panel.Invalidate()
    End Sub
    Private Sub _FilterTextBox_MouseHover(sender As Object, e As EventArgs) Handles _FilterTextBox.MouseHover, _Panel.MouseHover
      _TextboxState = VisualStyles.TextBoxState.Hot
      _Panel.Invalidate()
    End Sub
    Private Sub _FilterTextBox_MouseLeave(sender As Object, e As EventArgs) Handles _FilterTextBox.MouseLeave, _Panel.MouseLeave
      ' When the mouse leaves, a focused box keeps the Selected frame instead of going back to
      ' Normal.
      If _FilterTextBox.Focused Then
        _TextboxState = VisualStyles.TextBoxState.Selected
      Else
        _TextboxState = VisualStyles.TextBoxState.Normal
      End If
      _Panel.Invalidate()
    End Sub
    Private Sub _FilterTextBox_TextChanged(sender As Object, e As EventArgs) Handles _FilterTextBox.TextChanged
      ' Set only while this handler clears the text itself, so the nested TextChanged it triggers
      ' returns at once.
      If _FilterIntern Then Return
      If Not _FilterTextBoxVisible Then Return
      ' While _SendKeys is set, the first empty text only clears the flag instead of closing the
      ' box.
      If _SendKeys Then
        If _FilterTextBox.TextLength = 0 Then
          _SendKeys = False
          Return
        End If
      End If
      ' A text made of a single null character is ignored and does not filter.
      If _FilterTextBox.Text = ChrW(0) Then Return
      ' This exact string is wiped without filtering. _FilterIntern makes the resulting empty-text
      ' event return early instead of toggling the box.
      If _FilterTextBox.Text = "žđĊ" Then
        _FilterIntern = True
        _FilterTextBox.Text = ""
        _FilterIntern = False
        Return
      End If
      ' Deleting all the text closes the filter through the toggle rather than filtering with an
      ' empty string.
      If _FilterTextBox.TextLength = 0 Then
        ToggleFilterTextBox()
        Return
      End If

      Filter(_FilterTextBox.Text)
    End Sub

#End Region

    ''' <summary>
    ''' Disposes and clears the panel controls only when the filter box is shown. Any exception
    ''' raised while disposing them is ignored, and the fields are cleared afterwards.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
      If Not _IsDisposed Then
        If disposing Then
          If _FilterTextBoxVisible Then
            Try
              _FilterDelButton.Dispose()
              _FilterTextBox.Dispose()
              _Panel.Dispose()
            Catch ex As Exception
            End Try
            _FilterDelButton = Nothing
            _FilterTextBox = Nothing
            _Panel = Nothing
          End If
        End If
      End If
      ' Set on every call, so later calls do nothing.
      _IsDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      ' GC.SuppressFinalize skips finalization once the object has been disposed explicitly.
      Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub

  End Class

  Private Delegate Sub SetMetaCallback(ByVal grid As DataGridView, ByVal rows As List(Of DataGridViewRow))

  Public Delegate Sub IsDirtyEventHandler()

  ''' <summary>
  ''' Members take consecutive values from 0. For example, MsgBoxSettingsCannotBeLoaded is 0,
  ''' LeftLine0Name is 5, RightLine0Name is 17 and RightLine6Name is 23.
  ''' </summary>
  Public Enum ResourceIndex
    MsgBoxSettingsCannotBeLoaded
    MsgBoxDPIMustNotEmpty
    MsgBoxDPIMustBeNumeric
    MsgBoxEPTiffNoExif
    MsgBoxPictureTypeCannotCreateExif
    LeftLine0Name
    LeftLine1Name
    LeftLine2Name
    LeftLine3Name
    LeftLine4Name
    LeftLine5Name
    LeftLine6Name
    LeftLine7Name
    LeftLine8Name
    LeftLine9Name
    LeftLine10Name
    LeftLine11Name
    RightLine0Name
    RightLine1Name
    RightLine2Name
    RightLine3Name
    RightLine4Name
    RightLine5Name
    RightLine6Name
  End Enum

End Class
End Namespace
