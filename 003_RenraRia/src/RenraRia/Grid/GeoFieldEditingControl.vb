Imports RenraRia.Types

Namespace RenraRia.Grid
#Region "GeoField"

    Friend Class GeoFieldEditingControl
        Inherits GeoField
        Implements IDataGridViewEditingControl

        Private dataGridViewControl As DataGridView
        Private rowIndexNum As Integer
        Private _Format As GeoCoordinate.ViewFormat = GeoCoordinate.ViewFormat.German
        Public Property Format() As GeoCoordinate.ViewFormat
            Get
                Return _Format
            End Get
            Set(value As GeoCoordinate.ViewFormat)
                _Format = value
            End Set
        End Property

        Public Sub New()
            Try
                BorderStyle = Windows.Forms.BorderStyle.None
            Catch
            End Try
        End Sub

        Public Sub New(Format As GeoCoordinate.ViewFormat)
            Try
                BorderStyle = Windows.Forms.BorderStyle.None
            Catch
            End Try
            Me.Format = Format
        End Sub

#Region "IDataGridViewEditingControl Implementations"

        '''<summary>
        ''' 	Gets the formatted value of the cell contents.
        '''</summary>
        Public Property EditingControlFormattedValue As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
            Get
                Return Me.Value.ToString(_Format)
            End Get
            Set(value As Object)
                Select Case True
                    Case TypeOf value Is String
                        Dim gc As GeoCoordinate = Nothing
                        GeoCoordinate.TryParse(CStr(value), gc)
                        Me.Value = gc

                    Case TypeOf value Is GeoCoordinate
                        Me.Value = DirectCast(value, GeoCoordinate)

                    Case value Is Nothing
                        Me.Value = Nothing

                End Select

            End Set
        End Property

        ''' <summary>
        '''    Returns the formatted value of the cell.
        ''' </summary>
        ''' <param name="context">A bitwise combination of the DataGridViewDataErrorContexts values that describes the context.</param>
        ''' <returns></returns>
        Public Function GetEditingControlFormattedValue(context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue

            Return Me.Value
        End Function

        ''' <summary>
        ''' Called when the cell's style has changed
        ''' </summary>
        ''' <param name="dataGridViewCellStyle">The DataGridViewCellStyle to be applied to the editing control.</param>
        Public Sub ApplyCellStyleToEditingControl(dataGridViewCellStyle As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
            Font = dataGridViewCellStyle.Font
            ForeColor = dataGridViewCellStyle.ForeColor
            BackColor = dataGridViewCellStyle.BackColor
        End Sub

        ''' <summary>
        ''' Gets or sets the index of a DataGridView a control is contained in.
        ''' </summary>
        ''' <value></value>
        Public Property EditingControlRowIndex As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
            Get
                Return Me.rowIndexNum
            End Get
            Set(value As Integer)
                rowIndexNum = value
            End Set
        End Property

        ''' <summary>
        ''' Return True if key should be a manageable
        ''' </summary>
        ''' <param name="keyData"></param>
        ''' <param name="dataGridViewWantsInputKey"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function EditingControlWantsInputKey(keyData As Keys, dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
            Dim Key As Integer = (keyData And Keys.KeyCode)
            Select Case Key
                Case Keys.Left, Keys.Right, Keys.Up, Keys.Down, Keys.Home, Keys.End, Keys.PageUp, Keys.PageDown, Keys.Tab
                    Return True
                Case Else
                    Return Not dataGridViewWantsInputKey
            End Select
        End Function

        ''' <summary>
        ''' The control already edid
        ''' </summary>
        ''' <param name="selectAll"></param>
        Public Sub PrepareEditingControlForEdit(selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit

        End Sub

        ''' <summary>
        ''' Gets a value indicating whether the editing control needs to be repositioned when its value changes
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

        ''' <summary>
        ''' Gets or sets a value indicating whether the value of the editing control has changed
        ''' </summary>
        ''' <value></value>
        Public Property EditingControlValueChanged As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged
            Get
                Return _Dirty
            End Get
            Set(value As Boolean)
                Dirty = value
            End Set
        End Property

        ''' <summary>
        ''' Cursor to user during edit
        ''' </summary>
        ''' <value></value>
        Public ReadOnly Property EditingPanelCursor As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
            Get
                Return MyBase.Cursor
            End Get
        End Property

#End Region


        Protected Overrides Sub InternDirty(sender As Control)
            Try 'mark the datagridview as dirty since the texchaned event hasn't fired by now
                If EditingControlDataGridView IsNot Nothing Then
                    EditingControlDataGridView.NotifyCurrentCellDirty(True)
                End If
            Catch ex As NullReferenceException
            Catch
            End Try

            MyBase.InternDirty(sender)
        End Sub

    End Class

#End Region

End Namespace
