' Defines the two concrete kinds of device object: a file leaf and a folder that holds child
' objects. Both pass the identifier and name straight to the base constructor and answer IsFile
' and IsFolder with fixed, opposite values.
Namespace RenraRia.PortableDevices
    
    Public Class PortableDeviceFile
        Inherits PortableDeviceObject

        Public Sub New(ByVal Id As String, ByVal Name As String)
            MyBase.New(Id, Name)
        End Sub

        ' Path of this file
        Public Property Path As String

        Public Overrides Function IsFile() As Boolean
            Return True
        End Function

        Public Overrides Function IsFolder() As Boolean
            Return False
        End Function

    End Class

    Public Class PortableDeviceFolder
        Inherits PortableDeviceObject

        Public Sub New(ByVal Id As String, ByVal Name As String)
            MyBase.New(Id, Name)
            ' Files starts as an empty list so children can be added without a null check; entries
            ' may be files or folders, so folders can nest into a tree.
            Me.Files = New List(Of PortableDeviceObject)()
        End Sub

        ' Collection of files contained by this folder.
        Public Property Files As IList(Of PortableDeviceObject)

        Public Overrides Function IsFile() As Boolean
            Return False
        End Function

        Public Overrides Function IsFolder() As Boolean
            Return True
        End Function
    End Class

End Namespace
