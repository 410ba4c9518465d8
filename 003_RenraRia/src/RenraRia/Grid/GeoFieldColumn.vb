Imports RenraRia.Types

Namespace RenraRia.Grid
#Region "GeoFieldColumn"

    Public Class GeoLatitudeColumn
        Inherits GeoFieldColumn

        Public Sub New()
            MyBase.New(GeoCoordinate.ViewFormat.German, New RenraRia.Types.Latitude)
        End Sub

    End Class


    Public Class GeoLongitudeColumn
        Inherits GeoFieldColumn

        Public Sub New()
            MyBase.New(GeoCoordinate.ViewFormat.German, New RenraRia.Types.Longitude)
        End Sub

    End Class


    Public Class GeoFieldColumn
        Inherits DataGridViewColumn

        Protected _DefaultValue As GeoCoordinate

        ''' <summary>
        ''' 	Initializes a new instance of the 
        ''' <see cref = "GeoFieldColumn"/>
        ''' 	 class.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' 	Initializes a new instance of the 
        ''' <see cref = "GeoFieldColumn"/>
        ''' 	 class.
        ''' </summary>
        ''' <param name = "format">The <see cref="GeoCoordinate"/> view format.</param>
        ''' <param name = "DefaultValue">The default value. Typically use New <see cref="Latitude"/> or New <see cref="Longitude"/></param>
        Public Sub New(format As GeoCoordinate.ViewFormat, DefaultValue As GeoCoordinate)
            MyBase.New(New GeoFieldCell(format, DefaultValue))
            _DefaultValue = DefaultValue
        End Sub

        ''' <summary>
        ''' 	Initializes a new instance of the 
        ''' <see cref = "GeoFieldColumn"/>
        ''' 	 class.
        ''' </summary>
        ''' <param name = "cellTemplate">A <see 
        ''' 	cref = "GeoFieldCell"/>
        ''' 
        ''' 	 that is used as a template
        ''' 	for all cells in the column.</param>
        Public Sub New(cellTemplate As DataGridViewCell)
            MyBase.New(cellTemplate)
        End Sub

        Protected _Format As GeoCoordinate.ViewFormat = GeoCoordinate.ViewFormat.German

        Public Property Format() As GeoCoordinate.ViewFormat
            Get
                Return _Format
            End Get
            Set(value As GeoCoordinate.ViewFormat)
                _Format = value
            End Set
        End Property

        ''' <summary>
        ''' Gets the view format of a <see cref="GeoCoordinate"/>. German is default
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property ViewFormat() As GeoCoordinate.ViewFormat
            Get
                Return _Format
            End Get
        End Property


        ''' <summary>
        ''' 	Gets or sets the template used for all the cells in a column.
        ''' </summary>
        ''' <returns>
        ''' 	A <see cref = "GeoFieldCell"/>
        '''  that the column uses as a template.
        '''  When a column is inserted into the column collection or when the
        '''  <see cref="DataGridView.AllowUserToAddRows"/>
        '''  property is enabled, the grid cloning is created by cloning the 
        ''' <see cref = "GeoFieldCell"/>
        ''' 	 object returned by
        '''  the CellTemplate property. If the  CellTemplate property is null and a new
        '''  column is inserted into the collection or a new row is created another way,
        '''  then an <see cref="InvalidOperationException"/> is thrown.</returns>
        Public Overrides Property CellTemplate() As DataGridViewCell
            Get
                Return MyBase.CellTemplate
            End Get
            Set(value As DataGridViewCell)
                If Not (value Is Nothing) AndAlso Not value.[GetType]().IsAssignableFrom(GetType(GeoFieldCell)) Then
                    Throw New InvalidCastException("")
                End If
                MyBase.CellTemplate = value
            End Set
        End Property

        ''' <summary>
        ''' 	Creates an exact copy of this <see cref="GeoFieldColumn"/>. 
        ''' </summary>
        ''' <returns>An Object that represents the cloned <see cref="GeoFieldColumn"/>.</returns>
        Public Overrides Function Clone() As Object
            Dim giColumn As GeoFieldColumn = DirectCast(MyBase.Clone(), GeoFieldColumn)
            giColumn._Format = _Format
            giColumn.CellTemplate = CType(CellTemplate.Clone(), DataGridViewCell)
            Return giColumn
        End Function

    End Class

#End Region

End Namespace
