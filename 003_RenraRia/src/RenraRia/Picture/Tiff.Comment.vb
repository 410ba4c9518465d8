Namespace RenraRia.Picture
    Partial Public Class Tiff
        ''' <summary>
        ''' A comment of the picture: the Exif UserComment (written as Unicode) or the Windows XPComment of the first page.
        ''' </summary>
        Public Property Comment(ByVal Kind As CommentType) As String
            Get
                ' The getter never creates anything: if the Exif IFD or the first-page IFD is
                ' missing, it returns an empty string instead of failing.
                Select Case Kind
                    Case CommentType.UserComment
                        Dim exif As IFD = GetIFDByDef(IFDPos.ExifIFD)
                        If exif Is Nothing Then Return String.Empty
                        Return Picture.ConvertUserCommentTagToString(exif.Tag(ExifTag.UserComment), ByteOrder)
                    Case CommentType.XPComment
                        Dim p0 As IFD = GetIFDByDef(IFDPos.Page0)
                        If p0 Is Nothing Then Return String.Empty
                        Return Picture.ConvertXPTagToString(p0.Tag(ExifTag.XPComment))
                End Select
                Return String.Empty
            End Get
            Set(ByVal value As String)
                Select Case Kind
                    Case CommentType.UserComment
                        ' Setting a UserComment first creates the Exif IFD when none exists, so
                        ' the lookup on the next line finds one.
                        If Not ExifExists() Then ExifCreate()
                        Dim exif As IFD = GetIFDByDef(IFDPos.ExifIFD)
                        ' A null or empty value removes the tag instead of storing an empty
                        ' comment.
                        If String.IsNullOrEmpty(value) Then
                            exif.TagDelete(ExifTag.UserComment)
                        Else
                            exif.TagAdd(Picture.ConvertStringToUserCommentTag(value, Picture.UserCommentType.Unicode, ByteOrder))
                        End If
                    Case CommentType.XPComment
                        Dim p0 As IFD = GetIFDByDef(IFDPos.Page0)
                        If String.IsNullOrEmpty(value) Then
                            p0.TagDelete(ExifTag.XPComment)
                        Else
                            ' An XPComment is stored as UTF-16 bytes with a terminating null
                            ' character appended, and the tag is typed BYTE.
                            p0.TagAdd(ExifTag.XPComment, System.Text.Encoding.Unicode.GetBytes(value & vbNullChar), TIFF_IFDType.BYTE)
                        End If
                End Select
                ' Dirty is set for every Kind, including a Kind that matches neither case.
                Dirty = True
            End Set
        End Property
    End Class
End Namespace
