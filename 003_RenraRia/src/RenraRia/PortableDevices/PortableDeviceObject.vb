' Base for items on a portable device, holding the WPD object identifier, the name and an error
' result that starts as NoError. Subclasses report their kind through IsFile and IsFolder, while
' ItemType classifies by runtime type instead.
Namespace RenraRia.PortableDevices
    
    Public MustInherit Class PortableDeviceObject

        Protected Sub New(ByVal Id As String, ByVal Name As String)
            Me.ErrorCode = MTPErrorCodes.NoError
            Me.Id = Id
            Me.Name = Name
        End Sub

        ' WPD Error result returned for operations using this WPD object.
        Public Property ErrorCode As MTPErrorCodes

        ' WPD device object identifier.
        Public Property Id As String

        ' WPD device object name.
        Public Property Name As String

        Public Function GetItemType() As ItemTypes
            Return ItemType(Me)
        End Function

        ''' <summary>
        ''' The folder type is tested before the file type; any other subclass, or Nothing, gives
        ''' Unknown, because TypeOf and TryCast both fail on Nothing.
        ''' </summary>
        Public Shared Function ItemType(ByVal prkDevObj As PortableDeviceObject) As ItemTypes
            If TypeOf prkDevObj Is PortableDeviceFolder Then
                Return ItemTypes.Folder
            Else
                Dim file = TryCast(prkDevObj, PortableDeviceFile)
                If file IsNot Nothing Then Return ItemTypes.File
                Return ItemTypes.Unknown
            End If
        End Function

        Public MustOverride Function IsFile() As Boolean

        Public MustOverride Function IsFolder() As Boolean

    End Class
End Namespace
