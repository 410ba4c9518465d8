' A ColorButton subclass that the DataGridView can host as a cell editor through
' IDataGridViewEditingControl. The grid pushes a cell's value in through the
' EditingControlFormattedValue setter and reads it back as a ColorButtonValue that packs the
' button's Text and Image. The grid's own reference and the row index are kept in fields only for
' the grid to read back. Cell style is copied onto the button's font and colors before editing.
Namespace App.Grid
    ''' <summary>
    ''' Represents a ColorButton editing control hosted in a grid cell.
    ''' </summary>
    Friend Class ColorButtonEditingControl : Inherits ColorButton : Implements IDataGridViewEditingControl

        ''' <summary>
        ''' Set by the grid through EditingControlDataGridView and handed back unchanged by its
        ''' getter.
        ''' </summary>
        Dim dataGridViewControl As DataGridView

        ''' <summary>
        ''' Backing store for EditingControlRowIndex, written by the grid when editing starts.
        ''' </summary>
        Dim rowIndexNum As Integer

        ''' <summary>
        ''' Gets or sets the button style.
        ''' </summary>
        Public Property Format As ColorButton.ColorButtonStyle = ColorButton.ColorButtonStyle.Standard

        Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' ButtonStyle is assigned inside a Try that swallows any exception, but Format is set
        ''' afterwards regardless, so Format records the requested style even if applying it to the
        ''' button failed.
        ''' </summary>
        Sub New(ByVal Style As ColorButtonStyle)
            MyBase.New()

            Try
                ButtonStyle = Style
            Catch

            End Try

            Me.Format = Style
        End Sub

        ''' <summary>
        ''' The getter builds a fresh ColorButtonValue from the current Text and Image on each call.
        ''' The setter dispatches on runtime type: a String sets only Text, an Image sets only
        ''' Image, and a ColorButtonValue sets both.
        ''' </summary>
        Public Property EditingControlFormattedValue() As Object Implements System.Windows.Forms.IDataGridViewEditingControl.EditingControlFormattedValue
            Get
                Dim Data As New RenraRia.Grid.ColorButtonValue
                Data.Text = Me.Text
                Data.Image = Me.Image
                Return Data
            End Get
            Set(ByVal value As Object)
                ' Select Case True tries each TypeOf test in order and runs the first that holds;
                ' a value of any other type, including Nothing, matches no case and leaves the
                ' button unchanged.
                Select Case True
                    Case TypeOf value Is String
                        Me.Text = value

                    Case TypeOf value Is Image
                        Me.Image = value

                    Case TypeOf value Is RenraRia.Grid.ColorButtonValue
                        Dim Data As RenraRia.Grid.ColorButtonValue = value
                        Me.Image = Data.Image
                        Me.Text = Data.Text
                        Data = Nothing
                End Select
            End Set
        End Property

        ''' <summary>
        ''' The context is ignored; the result has the same shape as the
        ''' EditingControlFormattedValue getter.
        ''' </summary>
        Public Function GetEditingControlFormattedValue(ByVal context As DataGridViewDataErrorContexts) As Object Implements System.Windows.Forms.IDataGridViewEditingControl.GetEditingControlFormattedValue
            Dim Data As New RenraRia.Grid.ColorButtonValue
            Data.Image = Me.Image
            Data.Text = Me.Text
            Return Data
        End Function

        ''' <summary>
        ''' Only font, fore color and back color are taken from the cell style.
        ''' </summary>
        Public Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As System.Windows.Forms.DataGridViewCellStyle) Implements System.Windows.Forms.IDataGridViewEditingControl.ApplyCellStyleToEditingControl
            Me.Font = dataGridViewCellStyle.Font
            Me.ForeColor = dataGridViewCellStyle.ForeColor
            Me.BackColor = dataGridViewCellStyle.BackColor
        End Sub

        Public Property EditingControlRowIndex() As Integer Implements System.Windows.Forms.IDataGridViewEditingControl.EditingControlRowIndex
            Get
                Return rowIndexNum
            End Get
            Set(ByVal value As Integer)
                rowIndexNum = value
            End Set
        End Property

        Public Function EditingControlWantsInputKey(ByVal key As System.Windows.Forms.Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean Implements System.Windows.Forms.IDataGridViewEditingControl.EditingControlWantsInputKey
            ' Masking with KeyCode drops modifier bits, so Shift+Left still matches Keys.Left and
            ' stays with the control. Any other key is kept by the control only when the grid does
            ' not want it.
            Select Case key And Keys.KeyCode
                Case Keys.Left, Keys.Up, Keys.Right, Keys.Down, Keys.Home, Keys.End, Keys.PageDown, Keys.PageUp
                    Return True
                Case Else
                    Return Not dataGridViewWantsInputKey
            End Select
        End Function

        ''' <summary>
        ''' No preparation is done and selectAll is ignored.
        ''' </summary>
        Public Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean) Implements System.Windows.Forms.IDataGridViewEditingControl.PrepareEditingControlForEdit

        End Sub

        ''' <summary>
        ''' False tells the grid not to move or resize the control when its value changes.
        ''' </summary>
        Public ReadOnly Property RepositionEditingControlOnValueChange() As Boolean Implements System.Windows.Forms.IDataGridViewEditingControl.RepositionEditingControlOnValueChange
            Get
                Return False
            End Get
        End Property

        Public Property EditingControlDataGridView() As System.Windows.Forms.DataGridView Implements System.Windows.Forms.IDataGridViewEditingControl.EditingControlDataGridView
            Get
                Return dataGridViewControl
            End Get
            Set(ByVal value As System.Windows.Forms.DataGridView)
                dataGridViewControl = value
            End Set
        End Property

        ''' <summary>
        ''' The editing panel shows the button's own cursor.
        ''' </summary>
        Public ReadOnly Property EditingPanelCursor() As Cursor Implements System.Windows.Forms.IDataGridViewEditingControl.EditingPanelCursor
            Get
                Return MyBase.Cursor
            End Get
        End Property

        ''' <summary>
        ''' The getter returns False on every call and the setter discards what it is given.
        ''' </summary>
        Public Property EditingControlValueChanged() As Boolean Implements System.Windows.Forms.IDataGridViewEditingControl.EditingControlValueChanged
            Get
                Return False
            End Get
            Set(ByVal value As Boolean)

            End Set
        End Property

    End Class


End Namespace
