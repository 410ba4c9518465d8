' A toggle button opens or closes a secondary picture window that shows the reference image
' selected in a list. The window's closing events store its last location and size for the next
' opening, reset the toggle, and dispose and clear the shared window field. A nested list item
' type returns a cached thumbnail, or asks a thumbnail manager for picture info when none is
' cached yet.
Imports RenraRia.Picture.XMP

Imports PictureModule = RenraRia.Picture.Picture

Partial Public Class frmTimeSerialEdit
    Inherits Form

#Region "Properties"

#End Region

#Region "Constructor"

#End Region

#Region "Events"

    Private Sub btnViewReference_CheckedChanged(sender As Object, e As EventArgs) Handles btnViewReference.CheckedChanged

        Dim lChecked As Boolean = CType(sender, ColorButton).Checked

        If lChecked = False Then

            Try

                ' Any exception from closing is ignored. FormClosing then records the geometry and
                ' FormClosed disposes the window.
                If _ViewReference IsNot Nothing AndAlso _ViewReference.IsDisposed = False Then _ViewReference.Close()

            Catch
            End Try

        ElseIf lChecked = True Then

            ' With no selected reference there is nothing to display, so the toggle is reverted
            ' and the handler stops.
            If DirectCast(lstImageReference, ListBox).SelectedIndex = -1 Then

                CType(sender, ColorButton).Checked = False

                Exit Sub

            End If

            ' A live window is only shown again, so its picture stays as it was loaded. Only a
            ' missing or disposed window is rebuilt with the current selection.
            If _ViewReference Is Nothing OrElse _ViewReference.IsDisposed = True Then

                _ViewReference = New ViewPicture()

                ' An empty rectangle means no earlier window geometry was stored, so the viewer is
                ' centred over this form. For example, Left 100, Width 800 and viewer width 400
                ' give X = 100 + (400 >> 1) = 300.
                If _ViewRectangleReference.IsEmpty = True Then

                    _ViewReference.StartPosition = FormStartPosition.Manual

                    _ViewReference.Location = New Point(Left + ((Width - _ViewReference.Width) >> 1),
                                                            Top + ((Height - _ViewReference.Height) >> 1))

                Else

                    _ViewReference.StartPosition = FormStartPosition.Manual

                    _ViewReference.Location = _ViewRectangleReference.Location
                    _ViewReference.Size = _ViewRectangleReference.Size

                End If

                Using lPicture As New PictureModule(CType(lstImageReference.SelectedItem, ReferenceListItem).File, False, False)

                    _ViewReference.SetPicture(CType(lPicture.Image, Image), "", False, Nothing, Nothing)

                End Using

            End If
            _ViewReference.Show(Me)

        End If

    End Sub

    ''' <summary>
    ''' Clearing the field after disposing makes the next check create a fresh window.
    ''' </summary>
    Private Sub _ViewReference_FormClosed(sender As Object, e As FormClosedEventArgs) Handles _ViewReference.FormClosed

        Try
            _ViewReference.Dispose()
        Catch
        End Try

        _ViewReference = Nothing

    End Sub

    ''' <summary>
    ''' The geometry is captured here while the window still exists, and the toggle is unchecked to
    ''' match the closed window.
    ''' </summary>
    Private Sub _ViewReference_FormClosing(sender As Object, e As FormClosingEventArgs) Handles _ViewReference.FormClosing

        _ViewRectangleReference.Location = _ViewReference.Location
        _ViewRectangleReference.Size = _ViewReference.Size

        btnViewReference.Checked = False

    End Sub

#End Region

#Region "Types"

    Private Class ReferenceListItem
        Inherits RenraRia.Dialog.Routinen.ListBasics.WPListItem

        Public GUID As DateTime
        Private _File As RenraRia.File.FileInfo
        Public ThumbManager As Thumbnail.Manager
        Private _FileInfo As Thumbnail.PictureInfo

        Public Sub New()
        End Sub

        Public Property File As RenraRia.File.FileInfo
            Get
                Return _File
            End Get
            Set(value As RenraRia.File.FileInfo)
                _File = value
            End Set
        End Property

        ''' <summary>
        ''' Until FileInfo is assigned, each read repeats the ApplyPictureInfo request and returns
        ''' Nothing. The setter discards its value.
        ''' </summary>
        Public Overrides Property Image As Image
            Get

                If _FileInfo IsNot Nothing Then Return _FileInfo.DBThumb.Image

                If _File IsNot Nothing AndAlso ThumbManager IsNot Nothing Then

                    Me.ThumbManager.ApplyPictureInfo(Me._File, -1, GUID, False)

                End If

                Return Nothing

            End Get
            Set(value As Image)
            End Set
        End Property

        Public Property FileInfo As Thumbnail.PictureInfo
            Get
                Return _FileInfo
            End Get
            Set(value As Thumbnail.PictureInfo)
                _FileInfo = value
            End Set
        End Property

    End Class

    Private Delegate Sub UpdateListItemDelegate(ListBox As VelmeLix, Index As Integer, Info As Thumbnail.PictureInfo)

    Private Delegate Sub RefreshDelegate()

    Private Delegate Sub ShowFormDelegate()

    Public Enum ResourceIndex As Integer
        StateImageNr = 0
        BtnTextLess = 1
        BtnTextMore = 2
        DayName = 3
    End Enum

#End Region

End Class
