Imports System.ComponentModel
Imports RenraRia.Types

Namespace RenraRia.Grid
#Region "GeoFieldCell"


    Public Class GeoFieldCell
        Inherits DataGridViewTextBoxCell

        Protected _DefaultValue As GeoCoordinate = Nothing

#Region "Constructors"
        ''' <summary>
        ''' 	Initializes a new instance of the 
        ''' <see cref = "GeoFieldCell"/>
        ''' 	 class.
        ''' </summary>
        Public Sub New()
        End Sub
        ''' <summary>
        ''' 	Initializes a new instance of the 
        ''' <see cref = "GeoFieldCell"/>
        ''' 	 class.
        ''' </summary>
        ''' <param name = "DefaultValue">The default value. Typically use New <see cref="Latitude"/> or New <see cref="Longitude"/></param>
        Public Sub New(DefaultValue As GeoCoordinate)
            _DefaultValue = DefaultValue
        End Sub

        ''' <summary>
        ''' 	Initializes a new instance of the 
        ''' <see cref = "GeoFieldCell"/>
        ''' 	 class.
        ''' </summary>
        ''' <param name="Format">The view format of the coordinate.</param>
        ''' <param name="DefaultValue">The default value. Typically use New <see cref="Latitude"/> or New <see cref="Longitude"/></param>
        Public Sub New(Format As GeoCoordinate.ViewFormat, DefaultValue As GeoCoordinate)
            Me._Format = Format
            _DefaultValue = DefaultValue
        End Sub
#End Region

        Private _Format As GeoCoordinate.ViewFormat = GeoCoordinate.ViewFormat.German

        Public Property Format() As GeoCoordinate.ViewFormat
            Get
                Return _Format
            End Get
            Set(value As GeoCoordinate.ViewFormat)
                _Format = value
            End Set
        End Property

        ''' <summary>
        ''' 	Called when the cell is initialized for edit.
        ''' </summary>
        ''' <param name="rowIndex">The row index of the cell being edited.</param>
        ''' <param name="initialValue">The <see cref="GeoCoordinate"/> value of the cell.</param>
        ''' <param name="dataGridViewCellStyle">The style to apply to the editing control.</param>
        Public Overrides Sub InitializeEditingControl(rowIndex As Integer, initialValue As Object, dataGridViewCellStyle As DataGridViewCellStyle)

            MyBase.InitializeEditingControl(rowIndex, initialValue, dataGridViewCellStyle)
            Dim gi As GeoFieldEditingControl = DirectCast(DataGridView.EditingControl, GeoFieldEditingControl)

            ' Set the value of the editing control to the current cell value.
            Select Case True
                Case TypeOf Value Is String
                    ' Parse the string value into a coordinate.
                    Dim c As GeoCoordinate = Nothing
                    GeoCoordinate.TryParse(CType(Value, String), c)
                    gi.Format = _Format
                    gi.Value = c

                Case TypeOf Value Is GeoCoordinate
                    gi.Value = CType(Value, GeoCoordinate)
                Case Value Is Nothing
                    gi.Value = TryCast(_DefaultValue?.Clone(), GeoCoordinate)
            End Select
        End Sub
        '''<summary>
        ''' 	Specifies that the type of value that the cell formats is a 
        ''' <see cref = "String"/>
        ''' 	.
        '''</summary>
        '''<value>An instance of the Type of .NET Framework type to format to.
        '''	</value>
        Public Overrides ReadOnly Property FormattedValueType() As Type
            Get
                Return GetType(String)
            End Get
        End Property
        ''' <summary>
        ''' 	Retrieves the <see cref="GeoCoordinate"/> value after it has been parsed.			
        ''' </summary>
        ''' <param name = "value">The value to parse.</param>
        ''' <param name = "cellStyle">The <see cref="DataGridViewCellStyle"/>.</param>
        ''' <param name = "formattedValueTypeConverter">The <see cref="TypeConverter"/> for the parsed value.</param>
        ''' <param name = "valueTypeConverter">The <see cref="TypeConverter"/> for the underlying value.</param>
        Public Overrides Function ParseFormattedValue(value As Object, cellStyle As DataGridViewCellStyle, formattedValueTypeConverter As TypeConverter, valueTypeConverter As TypeConverter) As Object
            Dim gi As GeoCoordinate = DirectCast(value, GeoCoordinate)
            If Not gi.IsEmpty() Then
                Return value
            Else
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' 	Gets the type of the cell's editing control.
        ''' </summary>
        Public Overrides ReadOnly Property EditType() As Type
            Get
                Return GetType(GeoFieldEditingControl)
            End Get
        End Property
        ''' <summary>
        ''' 	Returns the formatted value of the cell.
        ''' </summary>
        ''' <param name="value">The underlying cell value.</param>
        ''' <param name="rowIndex">The row index of the cell</param>
        ''' <param name="cellStyle">A DataGridViewCellStyle that represents the cell style in effect for the cell.</param>
        ''' <param name="valueTypeConverter">A TypeConverter for the value type.</param>
        ''' <param name="formattedValueTypeConverter">A TypeConverter for the formatted value type.</param>
        ''' <param name="context">A bitwise combination of the DataGridViewDataErrorContexts values that describes the context.</param>
        Protected Overrides Function GetFormattedValue(value As Object, rowIndex As Integer, ByRef cellStyle As DataGridViewCellStyle, valueTypeConverter As TypeConverter, formattedValueTypeConverter As TypeConverter, context As DataGridViewDataErrorContexts) As Object
            If value Is Nothing Then
                Return String.Empty
            Else
                Dim gi As GeoCoordinate = DirectCast(value, GeoCoordinate)
                If gi.IsEmpty() Then
                    Return String.Empty
                Else
                    Return gi.ToString(_Format)
                End If
            End If
        End Function
        ''' <summary>
        ''' 	Gets the type of the cell's value.
        ''' </summary>
        Public Overrides ReadOnly Property ValueType() As Type
            Get
                Return GetType(GeoCoordinate)
            End Get
        End Property
        ''' <summary>
        ''' 	Gets the value to assign as the default value to a new cell that is created
        ''' 	in row. This property is always
        ''' 	<see cref = "Nothing"/>
        ''' 
        ''' .
        ''' </summary>
        Public Overrides ReadOnly Property DefaultNewRowValue() As Object
            Get
                Return Nothing
            End Get
        End Property


        ''' <summary>
        ''' 	Creates an exact copy of this <see cref="GeoFieldCell"/>. 
        ''' </summary>
        ''' <returns>An Object that represents the cloned <see cref="GeoFieldCell"/>.</returns>
        Public Overrides Function Clone() As Object
            Dim giCell As GeoFieldCell = DirectCast(MyBase.Clone(), GeoFieldCell)
            If _DefaultValue IsNot Nothing Then
                giCell._DefaultValue = CType(_DefaultValue.Clone(), GeoCoordinate)
            End If
            giCell.Format = Format
            Return giCell
        End Function
    End Class

#End Region

End Namespace
