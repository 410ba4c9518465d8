Namespace App
''' <summary>
''' Zugriff des Launchers auf sein Anwendungsobjekt (Launcher), den Computer und seine Formulare,
''' so wie My.Application, My.Computer und My.Forms es in einem Projekt ohne eigenes Sub Main tun.
''' Eine Klasse (kein Modul), damit "Application" in Namespace App weiter System.Windows.Forms.Application ist.
''' </summary>
Friend NotInheritable Class AppServices
    Private Shared _Application As Launcher
    Private Shared _Computer As Microsoft.VisualBasic.Devices.Computer
    Private Shared ReadOnly _Forms As New FormsCollection

    Private Sub New()
    End Sub

    Friend Shared ReadOnly Property Application As Launcher
        Get
            If _Application Is Nothing Then _Application = New Launcher
            Return _Application
        End Get
    End Property

    Friend Shared ReadOnly Property Computer As Microsoft.VisualBasic.Devices.Computer
        Get
            If _Computer Is Nothing Then _Computer = New Microsoft.VisualBasic.Devices.Computer
            Return _Computer
        End Get
    End Property

    Friend Shared ReadOnly Property Forms As FormsCollection
        Get
            Return _Forms
        End Get
    End Property

    ''' <summary>Die Formulare des Launchers, je eines, neu erstellt, wenn es geschlossen wurde.</summary>
    Friend NotInheritable Class FormsCollection
        Private _Card As Card

        Friend ReadOnly Property Card As Card
            Get
                If _Card Is Nothing OrElse _Card.IsDisposed Then _Card = New Card
                Return _Card
            End Get
        End Property
    End Class
End Class
End Namespace
