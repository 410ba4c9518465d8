' Global debug switch that owns the root ErrorContainer to which every ErrorSingle.Raise forwards
' its errors.
Namespace RenraRia
    Public Module Debug
        Public Property Switch As SwitchPosition
            Get
                Return mv_Debug
            End Get
            Set(value As SwitchPosition)
                mv_Debug = value
                Select Case value
                    ' Turning off discards the root and all errors collected in it.
                    Case SwitchPosition.Off
                        Root = Nothing
                    Case SwitchPosition.On
                        ' Switching on again while already on keeps the existing root and its
                        ' errors.
                        If (Root Is Nothing) Then
                            Root = New ErrorContainer
                        End If
                End Select
            End Set
        End Property
        Dim mv_Debug As SwitchPosition = SwitchPosition.Off
        Public Root As ErrorContainer = Nothing
        Enum SwitchPosition
            Off = 0
            [On] = 1
        End Enum
    End Module
End Namespace
