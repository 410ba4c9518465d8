' Two small holders wrap a signature string read from an ICC profile header and give it back
' unchanged through Description. Description maps both Nothing and the empty string to the empty
' string, so it never returns Nothing. The plain property, however, can still return Nothing if it
' was set to Nothing.
Namespace RenraRia.Picture.ColorProfile
''' <summary>
''' Manufacturer signature of an ICC profile (header bytes 48 and 80, 'pseq' entries).
''' </summary>
Public Class Manufacturer
    Private _Manufacturer As String = ""
    Public Sub New(Manufacturer As String)
        _Manufacturer = Manufacturer
    End Sub
    Public Property Manufacturer() As String
        Get
            Return _Manufacturer
        End Get
        Set(value As String)
            _Manufacturer = value
        End Set
    End Property
    Public ReadOnly Property Description As String
        Get
            ' Visual Basic treats a Nothing string as equal to an empty one, so both cases land
            ' here.
            Select Case _Manufacturer
                Case Nothing, ""
                    Return ""
                Case Else
                    Return _Manufacturer
            End Select
        End Get
    End Property
End Class
''' <summary>
''' Preferred CMM type of an ICC profile (header bytes 4 to 7).
''' </summary>
Public Class ColorManagementEngine
    Private _CMM As String = ""
    Public Sub New(CMM As String)
        _CMM = CMM
    End Sub
    Public Property CMM() As String
        Get
            Return _CMM
        End Get
        Set(value As String)
            _CMM = value
        End Set
    End Property
    Public ReadOnly Property Description As String
        Get
            ' Same mapping as Manufacturer.Description.
            Select Case _CMM
                Case Nothing, ""
                    Return ""
                Case Else
                    Return _CMM
            End Select
        End Get
    End Property
End Class
End Namespace
