' Represents a grid row that shows one read-only text cell holding a header, together with display
' settings (3D text direction, colours, font, a VistaLike flag) and a link to a Section and its
' nesting level. The settings are kept as plain values and nothing in this class draws with them,
' so painting code must read them back. Both constructors add the header cell and make the whole
' row read-only.
Namespace RenraRia.Dialog.Routinen.Controls.Grid
Public Class SectionRow
    Inherits DataGridViewRow

    Protected _Header As String

    Private _Text3D As Graphics.Text3DDirection = Graphics.Text3DDirection.None
    Private _ForeColor As Color = Color.Black
    Private _BackColor As Color = Color.LightGray
    ''' <summary>
    ''' Read from the row's default cell style when the field initializer runs; if that is Nothing,
    ''' the Font getter supplies a fallback.
    ''' </summary>
    Protected _Font As Font = Me.DefaultCellStyle.Font
    Private _VistaLike As Boolean = True

    Private _Section As Section
    ''' <summary>
    ''' Starts at 0; only the Level setter changes it.
    ''' </summary>
    Private _Level As Integer = 0

    Public Sub New(ByVal Header As String)
        Cells.Add(New DataGridViewTextBoxCell With {.Value = Header})
        Me.Cells(0).ReadOnly = True
        Me.ReadOnly = True
    End Sub

    Public Sub New(ByVal Header As String, ByVal F As Color, ByVal B As Color, Optional ByVal T3D As Graphics.Text3DDirection = Graphics.Text3DDirection.None)
        Cells.Add(New DataGridViewTextBoxCell With {.Value = Header, .ReadOnly = True})
        Me.Text3D = T3D
        Me.ForeColor = F
        Me.BackColor = B
        Me.ReadOnly = True
    End Sub

    Public Property Header As String
        Get
            Return _Header
        End Get
        Set(value As String)
            _Header = value
            ' Makes sure Cells(0) exists before the value is written to it.
            If Cells.Count = 0 Then Cells.Add(New DataGridViewTextBoxCell With {.ReadOnly = True})
            Me.Cells(0).Value = value
            Me.ReadOnly = True
        End Set
    End Property

    Public Property Text3D() As Graphics.Text3DDirection
        Get
            Return _Text3D
        End Get
        Set(ByVal value As Graphics.Text3DDirection)
            _Text3D = value
        End Set
    End Property

    Public Property ForeColor As Color
        Get
            Return _ForeColor
        End Get
        Set(value As Color)
            _ForeColor = value
        End Set
    End Property

    Public Property BackColor As Color
        Get
            Return _BackColor
        End Get
        Set(value As Color)
            _BackColor = value
        End Set
    End Property

    Public Property Font As Font
        Get
            ' The fallback is chosen once and then cached. It is the grid's font if the row
            ' already belongs to a grid, otherwise Control.DefaultFont, so a later change to the
            ' grid's font is not picked up.
            If _Font Is Nothing Then
                If DataGridView IsNot Nothing AndAlso DataGridView.Font IsNot Nothing Then
                    _Font = DataGridView.Font
                ElseIf Control.DefaultFont IsNot Nothing Then
                    _Font = Control.DefaultFont
                End If
            End If
            Return _Font
        End Get
        Set(ByVal value As Font)
            _Font = value
        End Set
    End Property

    Public Property VistaLike As Boolean
        Get
            Return _VistaLike
        End Get
        Set(value As Boolean)
            _VistaLike = value
        End Set
    End Property

    Public Property Section As Section
        Get
            Return _Section
        End Get
        Set(value As Section)
            _Section = value
        End Set
    End Property

    Public Property Level As Integer
        Get
            Return _Level
        End Get
        Set(value As Integer)
            _Level = value
        End Set
    End Property

End Class
End Namespace
