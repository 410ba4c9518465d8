Imports System.Runtime.InteropServices
Namespace RenraRia.Picture.ColorProfile
Partial Public Class CMS
    Partial Public Class CMSBitmapData
        Implements IDisposable, ICloneable
#Region "Protected members"
        ''' <summary>
        ''' A single converter instance is shared by all CMSBitmapData objects, including those of
        ''' derived types.
        ''' </summary>
        Protected Shared IConvert As New IConvert
        '(en) PixelWidth (System.Windows.Media.Imaging)
        '(en) PixelHeight (System.Windows.Media.Imaging)
        '(en) Format (System.Windows.Media.Imaging)
        '(en) BackBufferStride (System.Windows.Media.Imaging)
        ''' <summary> 0 = none, 1 = read, 2 = write </summary>
        Protected _Lock As Integer = 0
        Protected _GCHandle As New List(Of GCHandle)
        Protected _DPI As DPI
#End Region
        ''' <summary>
        ''' The constructor is protected, so only derived classes or members of this class can
        ''' create instances.
        ''' </summary>
        Protected Sub New()
        End Sub
#Region "Protected members"
#End Region

#Region "IDisposable Support"
#End Region

    End Class

End Class

End Namespace
