Option Strict On

Imports RenraRia.Types

Namespace RenraRia.Grid
''' <summary>
''' Der DataGridView-Spalten
''' </summary>
''' <remarks></remarks>
Public Class RationalFieldColumn
    Inherits DataGridViewColumn

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New(New RationalFieldCell())
    End Sub

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <param name="cellTemplate">Die Zelle</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal cellTemplate As DataGridViewCell)
        MyBase.New(cellTemplate)
    End Sub

    ''' <summary>
    ''' Der CellTemplate
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Property CellTemplate() As DataGridViewCell
        Get
            Return MyBase.CellTemplate
        End Get
        Set(ByVal value As DataGridViewCell)
            If value IsNot Nothing Then
                Dim tmpType As Type = value.[GetType]()
                If Not (tmpType.IsAssignableFrom(GetType(RationalFieldCell))) Then
                    Throw New System.InvalidCastException("")
                End If
            End If
            MyBase.CellTemplate = value
        End Set
    End Property
End Class

''' <summary>
''' Die DataGridView-Zelle
''' </summary>
''' <remarks></remarks>
Public Class RationalFieldCell
    Inherits DataGridViewTextBoxCell

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Initalisiert die Zelle
    ''' </summary>
    ''' <param name="rowIndex"></param>
    ''' <param name="initialFormattedValue"></param>
    ''' <param name="dataGridViewCellStyle"></param>
    ''' <remarks></remarks>
    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, _
            ByVal dataGridViewCellStyle As DataGridViewCellStyle)
        MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
        Dim ctl As DataGridViewRationalFieldEditingControl = DirectCast(Me.DataGridView.EditingControl, DataGridViewRationalFieldEditingControl)
        Select Case True
            Case TypeOf Me.Value Is String
                Dim er As Bruch = Nothing
                Bruch.TryParse(CStr(Me.Value), er, Bruch.FractionType.Empty)
                ctl.Value = er
            Case TypeOf Me.Value Is Bruch
                ctl.Value = DirectCast(Me.Value, Bruch)
        End Select
        ctl = Nothing
    End Sub

    ''' <summary>
    ''' Type to be stored in a cell
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property FormattedValueType() As Type
        Get
            Return GetType(String)
        End Get
    End Property

    ''' <summary>
    ''' Die Zelle parsen
    ''' </summary>
    ''' <param name="formattedValue"></param>
    ''' <param name="cellStyle"></param>
    ''' <param name="formattedValueTypeConverter"></param>
    ''' <param name="valueTypeConverter"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function ParseFormattedValue(ByVal formattedValue As Object, ByVal cellStyle As DataGridViewCellStyle, _
            ByVal formattedValueTypeConverter As System.ComponentModel.TypeConverter, ByVal valueTypeConverter As System.ComponentModel.TypeConverter) As Object
        Return formattedValue
    End Function

    ''' <summary>
    ''' Der EditType
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property EditType() As System.Type
        Get
            Return GetType(DataGridViewRationalFieldEditingControl)
        End Get
    End Property

    ''' <summary>
    ''' Type of values
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property ValueType() As Type
        Get
            Return GetType(Bruch)
        End Get
    End Property

    ''' <summary>
    ''' Default-Wert
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property DefaultNewRowValue() As Object
        Get
            Return Nothing
        End Get
    End Property
End Class
End Namespace
