#Region "Imports"
Imports System.ComponentModel
#End Region

Namespace RenraRia.Grid
    ''' <summary>
    ''' Rating bar column used for DataGridView
    ''' </summary>
    Friend Class RatingEditingColumn
        Inherits Rating
        Implements IDataGridViewEditingControl

#Region "Properties"

        ''' <summary>
        ''' Grid that hosts this control while it edits a cell; the grid sets it through
        ''' EditingControlDataGridView, and InternDirty uses it to report changes.
        ''' </summary>
        Private dataGridViewControl As DataGridView

        ''' <summary>
        ''' Row of the cell being edited, kept only so the grid can read it back through
        ''' EditingControlRowIndex.
        ''' </summary>
        Private rowIndexNum As Integer

        ''' <summary>
        ''' Kind of value the grid gets back: Integer maps to Rating and Double to RatingPercent.
        ''' The EditingControlFormattedValue setter overwrites it with the kind of the last value
        ''' written.
        ''' </summary>
        Private _ValueType As Type = GetType(Integer)

        ''' <summary>
        ''' Specifies the type of values to be edited by using a rating bar. R/W.
        ''' </summary>
        Public Property ValueType As Type
            Get
                Return _ValueType
            End Get
            Set(value As Type)
                ' Only Integer and Double are accepted; any other type throws ArgumentException
                ' before the field is changed.
                If value.Equals(GetType(Integer)) Then
                    Me._ValueType = value
                ElseIf value.Equals(GetType(Double)) Then
                    _ValueType = value
                Else
                    Throw New ArgumentException("Invalid value type.")
                End If
                _ValueType = value
            End Set
        End Property

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Removes the border, and an exception from the base setter is swallowed so construction
        ''' always completes.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Try
                MyBase.BorderStyle = BorderStyle.None
            Catch ex As Exception
            End Try
        End Sub

        Public Sub New(starsCountValue As Integer, buttonBackgroundValue As Boolean)
            MyBase.New()

            ' Settings are applied in this order; if one base setter throws, the later ones are
            ' skipped and the exception is swallowed, so the control keeps base defaults for them.
            Try
                MyBase.BorderStyle = BorderStyle.None
                MyBase.StarsCount = starsCountValue
                MyBase.ButtonBackground = buttonBackgroundValue
            Catch ex As Exception
            End Try
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Gets or sets the formatted value of the Rating.
        ''' </summary>
        Public Shadows Property EditingControlFormattedValue As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
            Get

                ' Integer yields Rating and Double yields RatingPercent; both setters only ever
                ' store Integer or Double, so the final Return is reached only as a fallback.
                If Me._ValueType.Equals(GetType(Integer)) Then
                    Return Me.Rating
                End If

                If Me._ValueType.Equals(GetType(Double)) Then
                    Return Me.RatingPercent
                End If

                Return Me.Rating
            End Get
            Set(value As Object)

                ' The stored type follows the value: 3 sets Rating 3 as Integer, 0.75 sets
                ' RatingPercent 0.75 as Double, the string "4" passes IsNumeric and becomes Rating
                ' 4, and Nothing or DBNull fail IsNumeric and reset Rating to 0.
                If TypeOf value Is Integer Then
                    Me.Rating = CInt(value)
                    Me._ValueType = GetType(Integer)
                ElseIf TypeOf value Is Double Then
                    Me.RatingPercent = CDbl(value)
                    Me._ValueType = GetType(Double)
                ElseIf IsNumeric(value) Then
                    Me.Rating = CInt(value)
                    Me._ValueType = GetType(Integer)
                Else
                    Me.Rating = 0
                    Me._ValueType = GetType(Integer)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns the formatted value of the Rating.
        ''' </summary>
        Public Function GetEditingControlFormattedValue(context As System.Windows.Forms.DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue

            ' Same mapping as the EditingControlFormattedValue getter; the context argument is
            ' ignored, so every context gets the same value.
            If Me._ValueType.Equals(GetType(Integer)) Then
                Return Me.Rating
            End If

            If Me._ValueType.Equals(GetType(Double)) Then
                Return Me.RatingPercent
            End If

            Return Me.Rating
        End Function

        ''' <summary>
        ''' Only the cell's back and fore colours are taken over; font, alignment and padding of the
        ''' style are ignored.
        ''' </summary>
        Public Sub ApplyCellStyleToEditingControl(cellStyle As System.Windows.Forms.DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
            With cellStyle
                Me.BackColor = .BackColor
                Me.ForeColor = .ForeColor
            End With
        End Sub

        Public Property EditingControlRowIndex As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
            Get
                Return Me.rowIndexNum
            End Get
            Set(value As Integer)
                Me.rowIndexNum = value
            End Set
        End Property

        Public Function EditingControlWantsInputKey(ByVal key As Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean Implements System.Windows.Forms.IDataGridViewEditingControl.EditingControlWantsInputKey
            ' Let the rating control handle the keys listed.
            Select Case key And (Keys.KeyCode Or Keys.Tab Or Keys.Left Or Keys.Right Or Keys.Up Or Keys.Down)
                ' The mask equals Keys.KeyCode, so modifiers are stripped first: Shift+Tab or
                ' Ctrl+Left still match here and stay with the control.
                Case Keys.Down, Keys.Up, Keys.Left, Keys.Right, Keys.Home, Keys.End, Keys.PageDown, Keys.PageUp, Keys.Tab
                    Return True
                ' Any other key goes to the control only when the grid does not want it.
                Case Else
                    Return Not dataGridViewWantsInputKey
            End Select
        End Function

        ''' <summary>
        ''' selectAll is ignored; the rating is left as the grid set it.
        ''' </summary>
        Public Sub PrepareEditingControlForEdit(selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit

        End Sub

        ''' <summary>
        ''' False: a value change never makes the grid move or resize the editing control.
        ''' </summary>
        Public ReadOnly Property RepositionEditingControlOnValueChange As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
            Get
                Return False
            End Get
        End Property

        Public Property EditingControlDataGridView As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
            Get
                Return dataGridViewControl
            End Get
            Set(value As DataGridView)
                dataGridViewControl = value
            End Set
        End Property

        Public Property EditingControlValueChanged As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged
            Get
                ' Changed state is kept in the base control's Dirty flag rather than in a field of
                ' this class.
                Return Me.Dirty
            End Get
            Set(value As Boolean)
                Me.Dirty = value
            End Set
        End Property

        ''' <summary>
        ''' Will be used to return current cursor
        ''' </summary>
        Public ReadOnly Property EditingPanelCursor As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
            Get
                Return MyBase.Cursor
            End Get
        End Property

        ''' <summary>
        ''' Each time InternDirty runs, the grid is first told the current cell is dirty so it will
        ''' commit the new value; if no grid is attached the call fails, the exception is swallowed,
        ''' and the base handling still runs.
        ''' </summary>
        Protected Overrides Sub InternDirty()
            Try
                EditingControlDataGridView.NotifyCurrentCellDirty(True)
            Catch ex As Exception
            End Try

            MyBase.InternDirty()
        End Sub

#End Region

    End Class
End Namespace
