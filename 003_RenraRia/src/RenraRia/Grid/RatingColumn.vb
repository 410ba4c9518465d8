' Declares a grid column whose cell template is a RatingCell built from a star count, a
' button-face background flag and a star color, so cells the grid adds to the column are copies of
' that template.
Namespace RenraRia.Grid

    Public Class RatingColumn
        Inherits System.Windows.Forms.DataGridViewColumn


        ''' Constructor
        Sub New(ByVal stars As Integer, ByVal BFace As Boolean, ByVal BColor As Color)

            ' The template carries these three settings, and RatingCell.Clone copies them with the
            ' value type into each cell made from it.
            MyBase.New(New RatingCell(stars, BFace, BColor))

        End Sub

        Public Overrides Property CellTemplate() As System.Windows.Forms.DataGridViewCell
            Get
                Return (CType(MyBase.CellTemplate, System.Windows.Forms.DataGridViewCell))

            End Get
            Set(ByVal value As System.Windows.Forms.DataGridViewCell)
                If value IsNot Nothing AndAlso Not value.GetType().IsAssignableFrom(GetType(RatingCell)) Then
                    Throw New InvalidCastException("Must be a ContactCell")
                End If
                MyBase.CellTemplate = value
            End Set
        End Property
        Private _Stars As Integer = 5
        Private _Buttonface As Boolean = False

    End Class
End Namespace
