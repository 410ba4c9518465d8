Option Strict On

Imports System.ComponentModel
Imports System.Windows.Forms
Imports RenraRia.Types

Namespace RenraRia.Grid
''' <summary>
''' Der ValueXY Editor
''' </summary>
''' <remarks></remarks>
Partial Friend Class DataGridViewRationalFieldEditingControl
    Inherits RationalField
    Implements IDataGridViewEditingControl

    'The grid that owns this EditingControl
    Private dataGridViewControl As DataGridView

    Private rowIndexNum As Integer

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()

        Try

            ' Do not allow any margins
            BorderStyle = Windows.Forms.BorderStyle.None
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Gets or sets the formatted value of the cell
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property EditingControlFormattedValue() As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            Select Case Me.Type
                Case FractionType.Empty
                    Return ""
            End Select
            Return Me.Value.ToString()
        End Get
        Set(ByVal value As Object)
            Select Case True
                Case TypeOf value Is String
                    Dim er As Bruch = Nothing
                    Bruch.TryParse(CStr(value), er, Bruch.FractionType.Empty)
                    Me.Value = er
                Case TypeOf value Is Bruch
                    Me.Value = DirectCast(value, Bruch)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Gets the formatted value of the cell
    ''' </summary>
    ''' <param name="context">Error contexts</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetEditingControlFormattedValue(ByVal context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
        Return Me.Value
    End Function

    ''' <summary>
    ''' Applies the DataGridViewCellStyle to the underlying control.
    ''' </summary>
    ''' <param name="dataGridViewCellStyle">Zelle</param>
    ''' <remarks></remarks>
    Public Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
        Me.Font = dataGridViewCellStyle.Font
        Me.ForeColor = dataGridViewCellStyle.ForeColor
        Me.BackColor = dataGridViewCellStyle.BackColor
    End Sub

    ''' <summary>
    ''' Gets or sets the row index of the editing control
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property EditingControlRowIndex() As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return rowIndexNum
        End Get
        Set(ByVal value As Integer)
            rowIndexNum = value
        End Set
    End Property

    ''' <summary>
    ''' Determines whether the specified key is a regular input key
    ''' </summary>
    ''' <param name="keyData">Key event</param>
    ''' <param name="dataGridViewWantsInputKey">Cell requests</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function EditingControlWantsInputKey(ByVal keyData As Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
        Select Case (keyData And Keys.KeyCode)
            Case Keys.Tab, Keys.Up, Keys.Down, Keys.Left, Keys.Right,
                Keys.PageDown, Keys.Home, Keys.PageUp, Keys.End
                Return True
            Case Else
                Return Not dataGridViewWantsInputKey
        End Select
    End Function

    ''' <summary>
    ''' Prepares the control for editing
    ''' </summary>
    ''' <param name="selectAll">Auswählen?</param>
    ''' <remarks></remarks>
    Public Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit

    End Sub

    ''' <summary>
    ''' Gets a value indicating whether the editing control must be repositioned
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property RepositionEditingControlOnValueChange() As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Property which indicates the grid that owns this control
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property EditingControlDataGridView() As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return dataGridViewControl
        End Get
        Set(ByVal value As DataGridView)
            dataGridViewControl = value
        End Set
    End Property

    ''' <summary>
    ''' Property which indicates whether the value of the editing control has changed or not
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property EditingControlValueChanged() As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged
        Get
            Return Me._Dirty
        End Get
        Set(ByVal value As Boolean)
            Me.Dirty = value
        End Set
    End Property

    ''' <summary>
    ''' Cursor of the editing panel
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property EditingPanelCursor() As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return MyBase.Cursor
        End Get
    End Property

    ''' <summary>
    ''' Dirty
    ''' </summary>
    ''' <param name="newControl"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub InternDirty(ByVal newControl As Control)
        Try

            Me.EditingControlDataGridView.NotifyCurrentCellDirty(True)
        Catch
        End Try
        MyBase.InternDirty(newControl)
    End Sub
End Class
End Namespace
