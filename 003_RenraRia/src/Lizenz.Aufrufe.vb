''' <summary>
''' Lizenz bestellen (Menü Hilfe, Lizenzdialog): zeigt das Bestellformular.
''' </summary>
Friend NotInheritable Class dk

    Private Sub New()
    End Sub

    Public Shared Sub Go()
        Using Order As New LizenzBestellFormular
            Order.ShowDialog()
        End Using
    End Sub

End Class

''' <summary>
''' Lizenzschlüssel eingeben (Info-Dialog): zeigt den Lizenzdialog.
''' </summary>
Friend NotInheritable Class LicenseInput

    Private Sub New()
    End Sub

    Public Shared Sub Go()
        AppFunctions.LizenzDialog()
    End Sub

End Class
