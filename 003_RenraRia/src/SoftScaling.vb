Public Class SoftScaling

    Protected _Form As Form
    Protected _ControlData As New List(Of ControlData)
    Public Sub New(h As System.Windows.Forms.Form)
        _Form = h
        AddControlsData(h)
    End Sub

    Protected Sub AddControlsData(h As Control)

        _ControlData.Add(ControlData.Create(h))

        For Each r As Control In h.Controls

            AddControlsData(r)

        Next

    End Sub

    Public Sub Scale(p As Integer)

        For v As Integer = 0 To _ControlData.Count - 1

            _ControlData(v).Scale(p)

        Next

    End Sub

    Public Sub Restore(p As Integer)

        For v As Integer = 0 To _ControlData.Count - 1

            _ControlData(v).Restore()

        Next

    End Sub

End Class

Public MustInherit Class ControlData

    Protected _Width As Integer
    Protected _Height As Integer
    Protected _FontSize As Single
    '-----------------------------------------------------------------------------------
    Public MustOverride Sub Scale(h As Integer)
    '-----------------------------------------------------------------------------------
    Public MustOverride Sub Restore()
    '-----------------------------------------------------------------------------------
    Public Shared Function Create(h As Control) As ControlData

        Select Case True

            Case TypeOf h Is Form

                Return New ControlDataForm(CType(h, Form))

            Case TypeOf h Is Button

                Return New ControlDataButton(CType(h, Button))

            Case Else

                Return New ControlDataControl(h)

        End Select

    End Function
    '-----------------------------------------------------------------------------------

End Class
Public MustInherit Class ControlData(Of t)
    Inherits ControlData

    Protected _Control As t

    Public Sub New(h As t)
        _Control = h
    End Sub

    Public MustOverride Overrides Sub Scale(p As Integer)
    '-----------------------------------------------------------------------------------
    Public MustOverride Overrides Sub Restore()
    '-----------------------------------------------------------------------------------
End Class

Public Class ControlDataForm
    Inherits ControlData(Of Form)

    Public Sub New(h As Form)

        MyBase.New(h)

        With h

            _Width = .Width
            _Height = .Height
            _FontSize = .Font.Size

        End With

    End Sub
    '-----------------------------------------------------------------------------------
    Public Overrides Sub Restore()

        _Control.Size = New Size(_Width, _Height)
        _Control.Font = New Font(_Control.Font.FontFamily.Name, _FontSize, _Control.Font.Style, _Control.Font.Unit)

    End Sub
    '-----------------------------------------------------------------------------------
    Public Overrides Sub Scale(p As Integer)

        _Control.Size = New Size(_Width * p \ 100, _Height * p \ 100)
        _Control.Font = New Font(_Control.Font.FontFamily.Name, CSng(_FontSize * p / 100.0!), _Control.Font.Style, _Control.Font.Unit)

    End Sub
    '-----------------------------------------------------------------------------------

End Class

Public Class ControlDataButton
    Inherits ControlData(Of Button)

    Public Sub New(h As Button)

        MyBase.New(h)

        _Width = h.Width
        _Height = h.Height
        _FontSize = h.Font.Size

    End Sub
    '-----------------------------------------------------------------------------------
    Public Overrides Sub Restore()

        _Control.Size = New Size(_Width, _Height)
        _Control.Font = New Font(_Control.Font.FontFamily.Name, _FontSize, _Control.Font.Style, _Control.Font.Unit)

    End Sub
    '-----------------------------------------------------------------------------------
    Public Overrides Sub Scale(p As Integer)

        _Control.Size = New Size(_Width * p \ 100, _Height * p \ 100)
        _Control.Font = New Font(_Control.Font.FontFamily.Name, CSng(_FontSize * p / 100.0!), _Control.Font.Style, _Control.Font.Unit)

    End Sub
    '-----------------------------------------------------------------------------------

End Class

Public Class ControlDataControl
    Inherits ControlData(Of Control)

    Public Sub New(h As Control)

        MyBase.New(h)

        _Width = h.Width
        _Height = h.Height
        _FontSize = h.Font.Size

    End Sub
    '-----------------------------------------------------------------------------------
    Public Overrides Sub Restore()

        _Control.Size = New Size(_Width, _Height)
        _Control.Font = New Font(_Control.Font.FontFamily.Name, _FontSize, _Control.Font.Style, _Control.Font.Unit)

    End Sub
    '-----------------------------------------------------------------------------------
    Public Overrides Sub Scale(p As Integer)

        _Control.Size = New Size(_Width * p \ 100, _Height * p \ 100)
        _Control.Font = New Font(_Control.Font.FontFamily.Name, CSng(_FontSize * p / 100.0!), _Control.Font.Style, _Control.Font.Unit)

    End Sub
    '-----------------------------------------------------------------------------------

End Class
