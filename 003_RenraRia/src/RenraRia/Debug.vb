Option Explicit On
Option Strict On
Namespace RenraRia


Public Module Debug
    'Debug class offers a virtual error panel.
    'An instance of this class can be defiined as the root eid entry poit.

    Public Enum SwitchPosition As Integer
        Off = 0
        [On] = 1
    End Enum
    Private mv_Debug As SwitchPosition = SwitchPosition.Off
    Public Property [Switch]() As SwitchPosition
        Get
            Return mv_Debug
        End Get
        Set(ByVal value As SwitchPosition)
            mv_Debug = value
            Select Case value
                Case SwitchPosition.Off
                    Root = Nothing
                Case SwitchPosition.On
                    If Root Is Nothing Then
                        Root = New ErrorContainer
                    End If
            End Select
        End Set
    End Property

    '############################################################################
    '### Root - entrypoint..
    '############################################################################

    Public Root As ErrorContainer = Nothing
End Module
End Namespace
