' Creates a copy of an IFD tag for ICloneable by building a new instance and setting its tag,
' value type and value from the current object.
Option Strict On

Imports RenraRia.Common

Namespace RenraRia.Picture
    Partial Public Class IFDTag
        Implements ICloneable

#Region "Variable declarations"

#End Region

#Region "Functions"

        ''' <summary>
        ''' Clones the current TIFF tag object.
        ''' </summary>
        Public Overridable Function Clone() As Object Implements ICloneable.Clone
            Dim tempIFDTag As New IFDTag

            tempIFDTag.Tag = Tag
            tempIFDTag.ValueType = ValueType
            ' The value is read from the backing field but written through the Value property.
            tempIFDTag.Value = mv_Value

            Return tempIFDTag
        End Function

#End Region

    End Class
End Namespace
