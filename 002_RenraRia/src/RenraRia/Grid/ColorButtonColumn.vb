' Defines a DataGridView column whose cell template is a ColorButtonCell, built with default
' settings or with a given ColorButton style, plus a small holder pairing a text with an image.
Option Strict On
Imports System
Imports System.Drawing
Imports System.Windows.Forms

Namespace RenraRia.Grid
    Public Class ColorButtonColumn
        Inherits DataGridViewColumn

        Public Sub New()
            MyBase.New(New ColorButtonCell())
        End Sub

        Public Sub New(ByVal [as] As ColorButton.ColorButtonStyle)
            ' The style goes only to the template cell; this constructor leaves the Format
            ' property at its Standard default.
            MyBase.New(New ColorButtonCell([as]))
        End Sub

        Public Overrides Property CellTemplate() As DataGridViewCell
            Get
                Return MyBase.CellTemplate
            End Get
            Set(ByVal value As DataGridViewCell)
                ' Nothing passes through, while any other template is rejected unless a
                ' ColorButtonCell is assignable to its runtime type.
                If value IsNot Nothing AndAlso Not value.[GetType]().IsAssignableFrom(GetType(ColorButtonCell)) Then
                    Throw New InvalidCastException
                End If
                MyBase.CellTemplate = value
            End Set
        End Property

        Protected _Format As ColorButton.ColorButtonStyle = ColorButton.ColorButtonStyle.Standard
        Public Property Format() As ColorButton.ColorButtonStyle
            Get
                Return _Format
            End Get
            Set(ByVal value As ColorButton.ColorButtonStyle)
                _Format = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Public fields with no checks, so either may be Nothing.
    ''' </summary>
    Public Class ColorButtonValue
        Public Text As String
        Public Image As Image
    End Class
End Namespace
