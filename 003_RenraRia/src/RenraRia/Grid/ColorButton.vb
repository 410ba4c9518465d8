' Defines a grid column whose cell template is a ColorButtonCell, built with the default style or
' a given ColorButtonStyle, plus a small holder for a text and an image.
Imports System.Drawing.Drawing2D

Namespace RenraRia.Grid
Public Class ColorButtonColumn : Inherits DataGridViewColumn
#Region "Properties"
    Protected _Format As ColorButton.ColorButtonStyle = ColorButton.ColorButtonStyle.Standard
    Public Property Format As ColorButton.ColorButtonStyle
        Get
            Return _Format
        End Get
        Set(value As ColorButton.ColorButtonStyle)
            _Format = value
        End Set
    End Property

    Public Sub New()
        MyBase.New(New ColorButtonCell())
    End Sub

    Public Sub New(ByVal Style As ColorButton.ColorButtonStyle)
        ' The style goes only to the template cell, which the base column clones whenever it needs
        ' new cells.
        MyBase.New(New ColorButtonCell(Style))
    End Sub

    Public Overrides Property CellTemplate() As DataGridViewCell
        Get
            Return MyBase.CellTemplate
        End Get
        Set(ByVal value As DataGridViewCell)
            ' A null template goes straight to the base; any other value must pass this check or
            ' the assignment fails with InvalidCastException.
            If (value IsNot Nothing) AndAlso Not value.GetType().IsAssignableFrom(GetType(ColorButtonCell)) Then
                Throw New InvalidCastException("Must be an ColorButtonCell")
            Else
                MyBase.CellTemplate = value
            End If
        End Set
    End Property
#End Region
End Class
End Namespace

Namespace RenraRia.Grid
''' <summary>
''' Public fields that start as Nothing until set.
''' </summary>
Public Class ColorButtonValue
    Public Text As String
    Public Image As Image
End Class
End Namespace
