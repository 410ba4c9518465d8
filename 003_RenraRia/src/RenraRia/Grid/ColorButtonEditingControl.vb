' Lets a DataGridView cell be edited through a ColorButton. The grid hands the control the cell
' style, the row index and the owning grid. It reads and writes the button's text and image as one
' ColorButtonValue, and asks which keys the control handles. Navigation keys stay with the
' control. It never flags a pending value change, so the grid sees no dirty edit from it.
Namespace RenraRia.Grid

Friend Class ColorButtonEditingControl : Inherits ColorButton : Implements IDataGridViewEditingControl
   Private dataGridViewControl As DataGridView
   Private rowIndexNum As Integer

   Public Sub New()
      MyBase.New()
      Format = ColorButtonStyle.Standard
   End Sub

   Public Sub New(ByVal initialButtonImage As ColorButtonStyle)
      MyBase.New()
      Format = ColorButtonStyle.Standard
      ' If the ButtonStyle assignment throws, the exception is swallowed. Format still ends as the
      ' requested style either way, because the next line sets it unconditionally.
      Try : ButtonStyle = initialButtonImage : Catch : End Try
      Format = initialButtonImage
   End Sub

   Public Property Format As ColorButtonStyle

   Public Property EditingControlFormattedValue As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
      Get
         Dim result As New ColorButtonValue
         result.Text = Me.Text
         result.Image = Image
         Return result
      End Get
      Set(ByVal value As Object)
         ' Accepts a plain string, an image or a full ColorButtonValue. A string or an image alone
         ' leaves the other part unchanged. Nothing, or any other type, is ignored, since no
         ' TypeOf test matches it.
         If TypeOf value Is String Then
            Me.Text = CStr(value)
         ElseIf TypeOf value Is Image Then
            Image = CType(value, Image)
         ElseIf TypeOf value Is ColorButtonValue Then
            Dim buttonValue As ColorButtonValue = CType(value, ColorButtonValue)
            With Me
               .Image = buttonValue.Image
               .Text = buttonValue.Text
            End With
         End If
      End Set
   End Property

   ''' <summary>
   ''' Builds a fresh ColorButtonValue with the same text and image as the
   ''' EditingControlFormattedValue getter. The error context does not affect the result.
   ''' </summary>
   Public Function GetEditingControlFormattedValue(ByVal context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
      Dim result As New ColorButtonValue
      result.Image = Image
      result.Text = Me.Text
      Return result
   End Function

   Public Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
      Font = dataGridViewCellStyle.Font
      Me.ForeColor = dataGridViewCellStyle.ForeColor
      Me.BackColor = dataGridViewCellStyle.BackColor
   End Sub

   Public Property EditingControlRowIndex As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
      Get
         Return rowIndexNum
      End Get
      Set(ByVal value As Integer)
         rowIndexNum = value
      End Set
   End Property

   Public Function EditingControlWantsInputKey(ByVal key As System.Windows.Forms.Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
      ' Masking with KeyCode drops Shift, Ctrl and Alt, so Shift+Left reduces to Left and is kept
      ' by the control. Any other key goes to the control only when the grid does not want it.
      Select Case key And Keys.KeyCode
         Case Keys.Left, Keys.Up, Keys.Down, Keys.Right, Keys.Home, Keys.End, Keys.PageDown, Keys.PageUp
            Return True
         Case Else
            Return Not dataGridViewWantsInputKey
      End Select
   End Function

   Public Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
      ' No preparation needs to be done here!
   End Sub

   Public ReadOnly Property RepositionEditingControlOnValueChange As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
      Get
         ' No need for repositioning!
         Return False
      End Get
   End Property

   Public Property EditingControlDataGridView As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
      Get
         Return dataGridViewControl
      End Get
      Set(ByVal value As DataGridView)
         dataGridViewControl = value
      End Set
   End Property

   Public ReadOnly Property EditingPanelCursor As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
      Get
         Return MyBase.Cursor
      End Get
   End Property

   ''' <summary>
   ''' Always reports False and discards writes, so this flag never tells the grid of an unsaved
   ''' change.
   ''' </summary>
   Public Property EditingControlValueChanged As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged
      Get
         Return False
      End Get
      Set(ByVal value As Boolean)
         ' No code here. Value change notification not needed, as color changes
         ' only occur after a click event.
      End Set
   End Property
End Class
End Namespace
