' Tracks whether the batch view has unsaved changes with a flag that is mirrored in the text color
' of _DirtyControl, and exposes the file view. Dirty and ClearDirty change the control only when
' the flag really flips, so calling either one repeatedly does nothing more.
Imports RenraRia.Graphics.Codecs
Imports System.Runtime.InteropServices.GCHandle
Imports Ini
Imports RenraRia.GDI.Bitmap.WIC
Imports Accord.Imaging.Filters
Imports RenraRia.GDI.Bitmap
Imports RenraRia.Text.Formatting
Imports RenraRia.Localization
Imports RenraRia.XPathSelect
Imports RenraRia.Metadata
Imports RenraRia.Metadata.SelectionCommon
Imports RenraRia.ComponentSpecific.Photoshop.Metadata
Imports RenraRia.ComponentSpecific
Imports wpiptc
Imports wpiptc.Thumbnail
Namespace Batch
    Partial Public Class View : Implements IDisposable, ILocalizationResource
        Public Disposed As Boolean = False
        Private _Dirty As Boolean = False
        ''' <summary>
        ''' Marks the view as changed, turning the control red only on the first call after a clear.
        ''' </summary>
        Private Sub Dirty()
            If _Dirty = False Then
                _Dirty = True
                _DirtyControl.ForeColor = Color.Red
            End If
        End Sub
        ''' <summary>
        ''' Undoes Dirty by restoring the default control text color.
        ''' </summary>
        Private Sub ClearDirty()
            If _Dirty = True Then
                _Dirty = False
                _DirtyControl.ForeColor = SystemColors.ControlText
            End If
        End Sub
        Public ReadOnly Property FileView As Thumbnail.View
            Get
                Return mv_FileView
            End Get
        End Property
#Region "Replace Text"
#End Region
#Region "XMP"
#End Region
#Region "Misc"
#End Region
        Private _EnterListBox As Boolean = True
        ''' <summary>
        ''' When ImportSettings is Nothing, GenerateVarLists is skipped.
        ''' </summary>
        Public Sub New(ByVal ImportSettings As Misc)
            If ImportSettings IsNot Nothing Then GenerateVarLists()
        End Sub
    End Class
End Namespace
