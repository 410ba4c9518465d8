' Stand-in: the maker's licence assemblies (WPLicens, WPDKLicens), which are not to be had.
' It holds no licence and accepts no key: every key given to Register is refused, so the program
' stays unregistered and runs only within its trial time.

Namespace WPLicens

    Public NotInheritable Class Licence

        Private Sub New()
        End Sub

        ''' <summary>Licence holder: none.</summary>
        Public Shared ReadOnly Property Name As String
            Get
                Return ""
            End Get
        End Property

        ''' <summary>E-mail address of the licence holder: none.</summary>
        Public Shared ReadOnly Property EMail As String
            Get
                Return ""
            End Get
        End Property

        ''' <summary>Version of the licence: 0, unregistered.</summary>
        Public Shared ReadOnly Property Version As Integer
            Get
                Return 0
            End Get
        End Property

        ''' <summary>Additional modules of the licence: none.</summary>
        Public Shared ReadOnly Property State As Integer
            Get
                Return 0
            End Get
        End Property

        ''' <summary>Checks a licence key: the stand-in knows no key and refuses every one.</summary>
        Public Shared Function Register(ByVal Name As String, ByVal EMail As String, ByVal Key As String) As Boolean
            Return False
        End Function

    End Class

End Namespace
