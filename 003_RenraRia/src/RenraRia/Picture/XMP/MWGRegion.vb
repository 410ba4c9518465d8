' Holds a region: a few public text fields, a type and one AFData for its geometry. Whenever a
' region is built around an AFData, that object's Parent is pointed back at the region. Listeners
' hear of changes only when a caller invokes FireUpdateEvent with the parts that changed.
Namespace RenraRia.Picture.XMP

#Region "MWG"
    <DebuggerDisplay("MWGRegion({Type}): Name={Name}, Titel={Title}, Barcode = {BarCodeValue}")> _
    Public Class MWGRegion

        Public Name As String = String.Empty
        Public Description As String = String.Empty
        Public Type As MWGRegionType = MWGRegionType.[Nothing]
        Public BarCodeValue As String = String.Empty
        Public Title As String = String.Empty
        Public Extensions As Object

#Region "Constructors"
        ''' <summary>
        ''' Whichever region is constructed last around a given AFData becomes its Parent, so Clone
        ''' reparents the shared object.
        ''' </summary>
        Public Sub New(ByVal regionData As Tiff.AFData)
            _Data = regionData
            _Data.Parent = Me
        End Sub
        Public Sub New()
            _Data = New Tiff.AFData
            _Data.Parent = Me
        End Sub
#End Region

#Region "Functions & Subs"
        Public Event Update(ByVal region As MWGRegion, ByVal Type As UpdateType)

        ''' <summary>
        ''' The field and Data setters in this class don't call this, so callers must raise it
        ''' themselves.
        ''' </summary>
        Public Sub FireUpdateEvent(ByVal Type As UpdateType)
            RaiseEvent Update(Me, Type)
        End Sub
        ''' <summary>
        ''' Shallow copy: the clone shares _Data and Extensions with this region.
        ''' </summary>
        Public Overridable Function Clone() As MWGRegion
            Dim _NewRegion As New MWGRegion(_Data)

            _NewRegion.Name = Name
            _NewRegion.Description = Description
            _NewRegion.Type = Type
            _NewRegion.BarCodeValue = BarCodeValue
            _NewRegion.Title = Title
            _NewRegion.Extensions = Extensions

            Return _NewRegion
        End Function
#End Region

#Region "Props"
        ''' <summary>
        ''' These are bit flags, so values combine; for example, Name Or Title is 12. All is -1,
        ''' which sets every bit.
        ''' </summary>
        <Flags()> _
        Public Enum UpdateType
            Data = 1
            Type = 2
            Name = 4
            Title = 8
            Description = 16
            BarcodeValue = 32
            Extensions = 64
            All = -1
        End Enum

        Protected _Data As Tiff.AFData

        ''' <summary>
        ''' Unlike the constructors, the setter does not set the new value's Parent.
        ''' </summary>
        Public Property Data As Tiff.AFData
            Get
                Return _Data
            End Get
            Set(ByVal value As Tiff.AFData)
                _Data = value
            End Set
        End Property
#End Region

    End Class
#End Region
End Namespace
