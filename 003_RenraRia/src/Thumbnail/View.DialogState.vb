Namespace Thumbnail
    Partial Public Class View

        ''' <summary>
        ''' Wird mit StartDialogAction an die Empfänger gegeben, bevor die Ansicht einen Dialog öffnet, und mit
        ''' EndDialogAction danach: ein Empfänger, der dafür etwas zurückstellt (z. B. ein Fenster ausblendet), merkt
        ''' sich das in Action und Flags und stellt es am Ende wieder her.
        ''' </summary>
        Public Class DialogState
            Public Action As Boolean
            Public Flags As Integer
        End Class

    End Class
End Namespace
