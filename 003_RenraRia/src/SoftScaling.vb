''' <summary>
''' Records every control's size and font size once, when the form is passed to the constructor, and
''' later rescales or restores them from that record. The constructor walks the control tree
''' depth-first, and ControlData.Create picks a ControlDataForm, ControlDataButton or
''' ControlDataControl for each node to hold its baseline. Scale always computes from the stored
''' baseline, so repeated calls with different percentages do not compound, and Restore puts the
''' baseline back. Controls added to the form after construction are not tracked.
''' </summary>
Public Class SoftScaling

    Protected _Form As Form
    ''' <summary>
    ''' Holds one entry per control, each parent listed before its children, in the order
    ''' AddControlsData visits them.
    ''' </summary>
    Protected _ControlData As New List(Of ControlData)
    Public Sub New(Form As System.Windows.Forms.Form)
        _Form = Form
        AddControlsData(Form)
    End Sub

    ''' <summary>
    ''' Pre-order recursion: the control itself is recorded first, then each child together with its
    ''' descendants.
    ''' </summary>
    Protected Sub AddControlsData(Target As Control)

        _ControlData.Add(ControlData.Create(Target))

        For Each Child As Control In Target.Controls

            AddControlsData(Child)

        Next

    End Sub

    Public Sub Scale(Percent As Integer)

        ' Entries are applied in recorded order, form first, each from its own stored values.
        For i As Integer = 0 To _ControlData.Count - 1

            _ControlData(i).Scale(Percent)

        Next

    End Sub

    Public Sub Restore(Percent As Integer)

        For i As Integer = 0 To _ControlData.Count - 1

            _ControlData(i).Restore()

        Next

    End Sub

End Class

''' <summary>
''' The three fields hold the baseline captured by each subclass constructor; Scale and Restore only
''' read them.
''' </summary>
Public MustInherit Class ControlData

    Protected _Width As Integer
    Protected _Height As Integer
    Protected _FontSize As Single
    '-----------------------------------------------------------------------------------
    Public MustOverride Sub Scale(Percent As Integer)
    '-----------------------------------------------------------------------------------
    Public MustOverride Sub Restore()
    '-----------------------------------------------------------------------------------
    Public Shared Function Create(Target As Control) As ControlData

        ' Cases are tested top to bottom and the first true one wins, so a Form gets
        ' ControlDataForm, a Button gets ControlDataButton, and anything else gets
        ' ControlDataControl.
        Select Case True

            Case TypeOf Target Is Form

                Return New ControlDataForm(CType(Target, Form))

            Case TypeOf Target Is Button

                Return New ControlDataButton(CType(Target, Button))

            Case Else

                Return New ControlDataControl(Target)

        End Select

    End Function
    '-----------------------------------------------------------------------------------

End Class
''' <summary>
''' Keeps a typed reference to the target so subclasses can reach its members without casting.
''' </summary>
Public MustInherit Class ControlData(Of TControl)
    Inherits ControlData

    Protected _Control As TControl

    Public Sub New(Target As TControl)
        _Control = Target
    End Sub

    Public MustOverride Overrides Sub Scale(Percent As Integer)
    '-----------------------------------------------------------------------------------
    Public MustOverride Overrides Sub Restore()
    '-----------------------------------------------------------------------------------
End Class

Public Class ControlDataForm
    Inherits ControlData(Of Form)

    Public Sub New(Target As Form)

        MyBase.New(Target)

        With Target

            _Width = .Width
            _Height = .Height
            ' Font.Size is measured in the font's own Unit, and Restore and Scale reuse that Unit,
            ' so the stored number keeps its meaning.
            _FontSize = .Font.Size

        End With

    End Sub
    '-----------------------------------------------------------------------------------
    Public Overrides Sub Restore()

        _Control.Size = New Size(_Width, _Height)
        ' Only the size comes from the baseline; the family name, style and unit are taken from
        ' the current font.
        _Control.Font = New Font(_Control.Font.FontFamily.Name, _FontSize, _Control.Font.Style, _Control.Font.Unit)

    End Sub
    '-----------------------------------------------------------------------------------
    Public Overrides Sub Scale(Percent As Integer)

        ' Integer division truncates: a width of 300 at 150 gives 450, and a width of 101 at 50
        ' gives 50.
        _Control.Size = New Size(_Width * Percent \ 100, _Height * Percent \ 100)
        ' Font size uses floating division, so 9 at 150 gives 13.5 rather than a truncated value.
        _Control.Font = New Font(_Control.Font.FontFamily.Name, CSng(_FontSize * Percent / 100.0!), _Control.Font.Style, _Control.Font.Unit)

    End Sub
    '-----------------------------------------------------------------------------------

End Class

Public Class ControlDataButton
    Inherits ControlData(Of Button)

    Public Sub New(Target As Button)

        MyBase.New(Target)

        ' Same baseline capture as for a form, held here for a Button.
        _Width = Target.Width
        _Height = Target.Height
        _FontSize = Target.Font.Size

    End Sub
    '-----------------------------------------------------------------------------------
    Public Overrides Sub Restore()

        _Control.Size = New Size(_Width, _Height)
        _Control.Font = New Font(_Control.Font.FontFamily.Name, _FontSize, _Control.Font.Style, _Control.Font.Unit)

    End Sub
    '-----------------------------------------------------------------------------------
    Public Overrides Sub Scale(Percent As Integer)

        ' Same arithmetic as ControlDataForm.Scale; for example, a height of 23 at 200 gives 46.
        _Control.Size = New Size(_Width * Percent \ 100, _Height * Percent \ 100)
        _Control.Font = New Font(_Control.Font.FontFamily.Name, CSng(_FontSize * Percent / 100.0!), _Control.Font.Style, _Control.Font.Unit)

    End Sub
    '-----------------------------------------------------------------------------------

End Class

Public Class ControlDataControl
    Inherits ControlData(Of Control)

    Public Sub New(Target As Control)

        MyBase.New(Target)

        ' Fallback for every control that is neither a Form nor a Button.
        _Width = Target.Width
        _Height = Target.Height
        _FontSize = Target.Font.Size

    End Sub
    '-----------------------------------------------------------------------------------
    Public Overrides Sub Restore()

        _Control.Size = New Size(_Width, _Height)
        _Control.Font = New Font(_Control.Font.FontFamily.Name, _FontSize, _Control.Font.Style, _Control.Font.Unit)

    End Sub
    '-----------------------------------------------------------------------------------
    Public Overrides Sub Scale(Percent As Integer)

        _Control.Size = New Size(_Width * Percent \ 100, _Height * Percent \ 100)
        ' A new Font is built each time because an existing Font's size cannot be changed in
        ' place.
        _Control.Font = New Font(_Control.Font.FontFamily.Name, CSng(_FontSize * Percent / 100.0!), _Control.Font.Style, _Control.Font.Unit)

    End Sub
    '-----------------------------------------------------------------------------------

End Class
