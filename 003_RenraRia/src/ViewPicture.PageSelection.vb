' Renders whichever page or stereo view is selected in the picture viewer's page combo box, and is
' built to run on a worker thread while a wait cursor shows. Thread3DSelectedIndexChanged reads
' the selected PictureListItem. It either turns the picture's two stereo images into an anaglyph
' through Work3D, or picks one page or frame from the format-specific source class, and passes the
' result to StartView. It then uses _Exif to set the rating control's visibility, enabled state
' and value, and stores the index in _3DIndex. Finally it writes size and aspect ratio to the
' status label through SetText, which marshals to the UI thread once the window handle exists.
Imports RenraRia
Imports RenraRia.Localization
Imports RenraRia.Design.Windows
Imports System.Windows
Imports System.Windows.Threading
Imports RenraRia.Picture
Imports RenraRia.Types
Imports System.Runtime.InteropServices
Imports System.Threading
Imports Microsoft.WindowsAPICodePack.Dialogs
Imports RenraRia.Picture.Routinen.Drawing
Imports System.Globalization.CultureInfo
Imports RenraRia.MessageBox

Partial Public Class ViewPicture
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

#Region " Fields and Controls "

#End Region

#Region " Explorer index is loaded "

    ''' <summary>Will set the render DIV3D in a thread inside a WaitCursor</summary>
    ''' <param name="index">The index of the combobox of this image</param>
    Private Sub Thread3DSelectedIndexChanged(ByVal index As Object)
        ' Copying the field into a local makes the whole run use one picture object, even if
        ' _Picture is reassigned while this thread works.
        Dim MyPicture As Picture = _Picture
        ' The parameter is Object so the method fits a parameterized thread start; CInt throws if
        ' the value cannot be converted.
        Dim ViewIndex As Integer = CInt(index)
        ' Entries that are not PictureListItem are ignored and change nothing on screen.
        Dim imgvi As PictureListItem = TryCast(tscImagePage.Items.Item(ViewIndex), PictureListItem)
        If imgvi Is Nothing Then Return
        ' The outer Try/Finally clears the wait cursor on every exit, including the early Returns.
        ' The inner Try only catches a thread abort, so an aborted render ends quietly.
        Try
            Try
                ' Switched on here and switched off only in the Finally at the end, so the two
                ' always pair up.
                ThreadSaveUseWaitCursor(True)
                ' Cleared first so that any branch that does not assign it ends with no Exif,
                ' which later hides the rating control.
                _Exif = Nothing
                ' The rating also stays 0 if the Rating tag later turns out to be missing or
                ' unconvertible.
                Rating.Rating = 0

                ' Item types not handled below change nothing on screen, but still reach the
                ' rating and status update with _Exif left Nothing.
                Select Case imgvi.Type
                    Case PictureListItem.ItemType.ColorAnaglyph
#Region " Farbe "
                        ' Anaglyph views use the Exif data of the whole file, so the rating stays
                        ' visible and editable for them.
                        _Exif = MyPicture.ExifObject

                        Dim ImageArray As Bitmap = Nothing
                        Dim ImageOriginal As Bitmap = Nothing
                        ' Both rotation values start at -1 and go to Get3DSingleImages along with
                        ' the two bitmaps; this method does not read them afterwards.
                        Dim Rotate0 As Integer = -1
                        Dim Rotate1 As Integer = -1
                        ' If the two single images cannot be obtained, a message is shown and the
                        ' method returns. The current view, _3DIndex and the rating are then left
                        ' untouched, and only the wait cursor is reset.
                        If MyPicture.Get3DSingleImages(ImageArray, ImageOriginal, Rotate0, Rotate1) Then
                            Try
                                ' Work3D merges the two images into a single colour anaglyph,
                                ' which StartView then displays.
                                Dim DIV3DImage As Image = Work3D.Convert2ColorView(ImageArray, ImageOriginal)
                                StartView(DIV3DImage)
                            Catch exA As ThreadAbortException
                                Exit Sub
                            Catch ex3D As Exception3D
                                MessageBox.Message.Show(ex3D.Message, _Resources(12), eIcon.Exclamation)
                            Catch ex As Exception
                                MessageBox.Message.Show(_Resources(13) & vbNullString & ex.Message, vbNullString)
                            End Try
                        Else
                            MessageBox.Message.Show(_Resources(13) & " ", vbNullString, eIcon.None)
                            Return
                        End If

#End Region
                    Case PictureListItem.ItemType.HalfColorAnaglyph
#Region " Farbe "
                        _Exif = MyPicture.ExifObject

                        Dim ImageArray As Bitmap = Nothing
                        Dim ImageOriginal As Bitmap = Nothing
                        Dim Rotate0 As Integer = -1
                        Dim Rotate1 As Integer = -1
                        If MyPicture.Get3DSingleImages(ImageArray, ImageOriginal, Rotate1, Rotate0) Then
                            Try
                                ' Same flow as the colour case, but the images are merged into a
                                ' half-colour anaglyph.
                                Dim DIV3DImage As Image = Work3D.Convert2HalfColorView(ImageArray, ImageOriginal)
                                StartView(DIV3DImage)
                            Catch exA As ThreadAbortException
                                Exit Sub
                            Catch ex3D As Exception3D
                                MessageBox.Message.Show(ex3D.Message, _Resources(12), eIcon.Exclamation)
                            Catch ex As Exception
                                MessageBox.Message.Show(_Resources(13) & vbNullString & ex.Message, vbNullString)
                            End Try
                        Else
                            MessageBox.Message.Show(_Resources(13) & " ", vbNullString, eIcon.None)
                            Return
                        End If

#End Region
                    Case PictureListItem.ItemType.OptimizedColorAnaglyph
#Region " Optimierte farbige "
                        _Exif = MyPicture.ExifObject

                        Dim ImageArray As Bitmap = Nothing
                        Dim ImageOriginal As Bitmap = Nothing
                        Dim Rotate0 As Integer = -1
                        Dim Rotate1 As Integer = -1
                        If MyPicture.Get3DSingleImages(ImageArray, ImageOriginal, Rotate1, Rotate0) Then
                            Try
                                ' Same flow again, producing the optimized colour anaglyph.
                                Dim DIV3DImage As Image = Work3D.Convert2OptimizeColorView(ImageArray, ImageOriginal)
                                StartView(DIV3DImage)
                            Catch exA As ThreadAbortException
                                Exit Sub
                            Catch ex3D As Exception3D
                                MessageBox.Message.Show(ex3D.Message, _Resources(12), eIcon.Exclamation)
                            Catch ex As Exception
                                MessageBox.Message.Show(_Resources(13) & vbNullString & ex.Message, vbNullString)
                            End Try
                        Else
                            MessageBox.Message.Show(_Resources(13) & " ", vbNullString, eIcon.None)
                            Return
                        End If

#End Region
                    Case PictureListItem.ItemType.SpezializeColorAnaglyph
#Region " Optimierte farbige "
                        _Exif = MyPicture.ExifObject

                        Dim ImageArray As Bitmap = Nothing
                        Dim ImageOriginal As Bitmap = Nothing
                        Dim Rotate0 As Integer = -1
                        Dim Rotate1 As Integer = -1
                        If MyPicture.Get3DSingleImages(ImageArray, ImageOriginal, Rotate1, Rotate0) Then
                            Try
                                ' Same flow, using Work3D's own optimized colour conversion.
                                Dim DIV3DImage As Image = Work3D.Convert2MyOptimizeColorView(ImageArray, ImageOriginal)
                                StartView(DIV3DImage)
                            Catch exA As ThreadAbortException
                                Exit Sub
                            Catch ex3D As Exception3D
                                MessageBox.Message.Show(ex3D.Message, _Resources(12), eIcon.Exclamation)
                            Catch ex As Exception
                                MessageBox.Message.Show(_Resources(13) & vbNullString & ex.Message, vbNullString)
                            End Try
                        Else
                            MessageBox.Message.Show(_Resources(13) & " ", vbNullString, eIcon.None)
                            Return
                        End If

#End Region
                    Case PictureListItem.ItemType.RBAnaglyph
#Region " Optimierte farbige "
                        _Exif = MyPicture.ExifObject

                        Dim ImageArray As Bitmap = Nothing
                        Dim ImageOriginal As Bitmap = Nothing
                        Dim Rotate0 As Integer = -1
                        Dim Rotate1 As Integer = -1
                        If MyPicture.Get3DSingleImages(ImageArray, ImageOriginal, Rotate1, Rotate0) Then
                            Try
                                ' Same flow, producing a red/blue anaglyph.
                                Dim DIV3DImage As Image = Work3D.Convert2RedBlueView(ImageArray, ImageOriginal)
                                StartView(DIV3DImage)
                            Catch exA As ThreadAbortException
                                Exit Sub
                            Catch ex3D As Exception3D
                                MessageBox.Message.Show(ex3D.Message, _Resources(12), eIcon.Exclamation)
                            Catch ex As Exception
                                MessageBox.Message.Show(_Resources(13) & vbNullString & ex.Message, vbNullString)
                            End Try
                        Else
                            MessageBox.Message.Show(_Resources(13) & " ", vbNullString, eIcon.None)
                            Return
                        End If
#End Region
                    Case PictureListItem.ItemType.GrayAnaglyph
#Region " Schwarz/Weiss "
                        _Exif = MyPicture.ExifObject

                        Dim ImageArray As Bitmap = Nothing
                        Dim ImageOriginal As Bitmap = Nothing
                        Dim Rotate0 As Integer = -1
                        Dim Rotate1 As Integer = -1
                        If MyPicture.Get3DSingleImages(ImageArray, ImageOriginal, Rotate1, Rotate0) Then
                            Try
                                ' Same flow, producing a gray anaglyph.
                                Dim DIV3DImage As Image = Work3D.Convert2GrayView(ImageArray, ImageOriginal)
                                StartView(DIV3DImage)
                            Catch exA As ThreadAbortException
                                Exit Sub
                            Catch ex3D As Exception3D
                                MessageBox.Message.Show(ex3D.Message, _Resources(12), eIcon.Exclamation)
                            Catch ex As Exception
                                MessageBox.Message.Show(_Resources(13) & vbNullString & ex.Message, vbNullString)
                            End Try
                        Else
                            MessageBox.Message.Show(_Resources(13) & " ", vbNullString, eIcon.None)
                            Return
                        End If
#End Region
                    Case PictureListItem.ItemType.Picture

                        ' A negative ImageNo renders nothing. _Exif stays Nothing, so the rating
                        ' is hidden and only the status text is refreshed for whatever image is
                        ' already shown.
                        If imgvi.ImageNo > -1 Then
                            ' A single page is picked by file format, because each source class
                            ' exposes its pages differently.
                            Select Case MyPicture.ImageType
                                Case RenraRia.Picture.Type.TIFF
#Region " TIFF "
                                    Dim jSource As Tiff = CType(MyPicture.SourceClass, Tiff)
                                    ' Is in mempor, not on filelocation
                                    If imgvi.ImageNo < jSource.Pages Then
                                        ' Only page 0 is tied to the file's Exif object. Other
                                        ' TIFF pages leave _Exif Nothing, so the rating is hidden
                                        ' while they are shown.
                                        If imgvi.ImageNo = 0 Then
                                            _Exif = MyPicture.ExifObject
                                        Else
                                            _Exif = Nothing
                                        End If
                                        ' CUInt cannot overflow here because ImageNo was already
                                        ' checked to be zero or more and below Pages.
                                        Dim pTmp As IFD = jSource.Page(CUInt(imgvi.ImageNo))
                                        Try
                                            StartView(pTmp.Picture)
                                        Catch ex As Exception
                                            ' A failed render shows resource 14 with the error
                                            ' text. The Return skips the rating update and leaves
                                            ' _3DIndex at its previous value.
                                            MessageBox.Message.Show(String.Concat(_Resources(14), Environment.NewLine, ex.Message))
                                            Return
                                        Finally
                                            ' EndUpdate(True) runs after every render attempt,
                                            ' whether it succeeded or failed, including the error
                                            ' Return.
                                            ImageView.EndUpdate(True)
                                        End Try
                                        pTmp = Nothing
                                    End If
                                    jSource = Nothing
#End Region
                                Case RenraRia.Picture.Type.JPEGXR
#Region " JPEGXR "
                                    Dim jSource As JPEGXR = CType(MyPicture.SourceClass, JPEGXR)
                                    ' Is in mempor, not on filelocation
                                    If imgvi.ImageNo < jSource.Pages Then
                                        If imgvi.ImageNo = 0 Then
                                            _Exif = MyPicture.ExifObject
                                        Else
                                            _Exif = Nothing
                                        End If
                                        Try
                                            ' JPEGXR frames are taken straight from the source's
                                            ' Picture by index, with no per-page object in
                                            ' between.
                                            StartView(jSource.Picture(imgvi.ImageNo))
                                        Catch ex As Exception
                                            MessageBox.Message.Show(String.Concat(_Resources(14), Environment.NewLine, ex.Message))
                                            Return
                                        Finally
                                            ImageView.EndUpdate(True)
                                        End Try
                                    End If
                                    jSource = Nothing
#End Region
                                Case RenraRia.Picture.Type.JPEG, RenraRia.Picture.Type.JPS
#Region " JPEG "
                                    Dim jSource As JPEG = CType(MyPicture.SourceClass, JPEG)
                                    ' Is in mempor, not on filelocation
                                    If imgvi.ImageNo < jSource.Pages Then
                                        ' Each JPEG page is its own JPEG object and must be
                                        ' initialized before use. A missing page or a failed Init
                                        ' shows resource 14 and returns before anything is
                                        ' displayed.
                                        Dim MyJPEG As JPEG = jSource.Page(imgvi.ImageNo)
                                        If MyJPEG Is Nothing OrElse Not MyJPEG.Init() Then
                                            MessageBox.Message.Show(_Resources(14))
                                            Return
                                        End If
                                        ' Unlike TIFF, every JPEG page brings its own Exif, so the
                                        ' rating can show for any page that has one.
                                        _Exif = MyJPEG.ExifObject
                                        Try
                                            Dim TmpPic As Bitmap = MyJPEG.Picture
                                            ' The rotation comes from the file-level orientation
                                            ' of _Picture, not from the page, so every page is
                                            ' turned the same way before display.
                                            Picture.ExifRotate(TmpPic, CInt(_Picture.Orientation))
                                            StartView(TmpPic)
                                        Catch exA As ThreadAbortException
                                            Exit Sub
                                        Catch ex As Exception
                                            MessageBox.Message.Show(String.Concat(_Resources(14), Environment.NewLine, ex.Message))
                                            Return
                                        Finally
                                            ImageView.EndUpdate(True)
                                        End Try
                                    End If
                                    jSource = Nothing
#End Region
#If False Then ' no PSD picture type in this version (RenraRia.Picture.Type)
                                ' Excluded by the #If False block, so this case is not compiled.
                                Case RenraRia.Picture.Type.PSD
                                    StartView(MyPicture.GetPicture(CUInt(imgvi.ImageNo)))
#End If
                                Case RenraRia.Picture.Type.CR3
#Region " CR3 "
                                    Dim jSource As CR3 = CType(MyPicture.SourceClass, CR3)
                                    ' Is in mempor, not on filelocation
                                    If imgvi.ImageNo < tscImagePage.Items.Count Then ' one entry per image of the file (built when it was loaded)
                                        If imgvi.ImageNo = 0 Then
                                            _Exif = MyPicture.ExifObject
                                        Else
                                            _Exif = Nothing
                                        End If
                                        Try
                                            ' CR3 images are fetched through the Picture's Bitmap
                                            ' accessor by index, not from the source class.
                                            StartView(MyPicture.Bitmap(CUInt(imgvi.ImageNo)))
                                        Catch ex As Exception
                                            MessageBox.Message.Show(String.Concat(_Resources(14), Environment.NewLine, ex.Message))
                                            Return
                                        Finally
                                            ImageView.EndUpdate(True)
                                        End Try
                                    End If
                                    jSource = Nothing
#End Region
                                Case RenraRia.Picture.Type.PCD
#Region " PCD "
#Disable Warning BC42016 ' Konvertierung von "Integer" in "UInteger" möglich. - - Stimmt, da negative Werte hier nicht getestet werden sollen.
                                    Dim jSource As PCD = CType(MyPicture.SourceClass, PCD)
                                    Try
                                        ' PCD has no page bound check here; an index the source
                                        ' cannot serve ends in the resource 14 error message.
                                        StartView(_Picture.Bitmap(CUInt(imgvi.ImageNo)))
                                    Catch ex As Exception
                                        MessageBox.Message.Show(String.Concat(_Resources(14), Environment.NewLine, ex.Message))
                                        Return
                                    Finally
                                        ImageView.EndUpdate(True)
                                    End Try
                                    jSource = Nothing
#End Region
                                ' Every other format ignores ImageNo and shows the first bitmap,
                                ' together with the file-level Exif.
                                Case Else
                                    Try
                                        _Exif = MyPicture.ExifObject
                                        StartView(MyPicture.Bitmap(0UI))
                                    Catch exA As ThreadAbortException
                                        Exit Sub
                                    Catch ex As Exception
                                        MessageBox.Message.Show(String.Concat(_Resources(14), Environment.NewLine, ex.Message))
                                        Return
                                    Finally
                                        ImageView.EndUpdate(True)
                                    End Try

                            End Select
                        End If

                End Select

                ' Marks the rating update as a region where an abort could affect other work, so
                ' the control is not left half-set.
                Thread.BeginCriticalRegion()
                ' Without Exif there is nothing to rate or store, so the control is zeroed and
                ' hidden.
                If _Exif Is Nothing Then
                    Rating.Rating = 0
                    Rating.ThreadSaveVisible(False)
                Else
                    Rating.ThreadSaveVisible(True)
                    ' Read-only pictures still show their rating, but it cannot be edited.
                    If _ReadOnly Then
                        Rating.Enabled = False
                    Else
                        Rating.Enabled = True
                    End If
                    ' The rating is read only from the first directory of the Exif object.
                    Dim ExifDirectory As IFD = _Exif.Page(0)
                    Dim RatingTag As IFDTag = ExifDirectory.Tag(ExifTag.Rating)
                    If RatingTag IsNot Nothing Then
                        Try
                            ' A value that cannot be converted is ignored, which leaves the 0 set
                            ' at the start.
                            Rating.Rating = CInt(RatingTag.Value)
                        Catch

                        End Try
                    Else
                        Rating.Rating = 0
                    End If
                    ExifDirectory = Nothing
                End If
                Thread.EndCriticalRegion()
                ' Only reached after a successful run; the early Returns keep the previous index.
                _3DIndex = ViewIndex

                ' With no image shown, the status text and zoom are left as they are.
                If ImageView.Image Is Nothing Then Exit Sub

                ' Adjust Size
                Dim TmpImage As Image = ImageView.Image
                ' The aspect ratio is built as a reduced width/height fraction. For example,
                ' 4000×3000 reduces to 4/3, and since the denominator is below 11 it is shown as a
                ' fraction. 1920×1081 cannot be reduced, so with denominator 1081 it is shown as
                ' the decimal 1.78, formatted in the current culture.
                Dim Bruch As New Bruch_INT(TmpImage.Width, TmpImage.Height)
                Bruch.FractionReduce()
                Dim tStr As String
                If Bruch.Denominator >= 11 Then
                    tStr = Math.Round(Bruch.ToDouble, 2).ToString()
                Else
                    tStr = Bruch.ToString(True)
                End If
                ' Resource 1 is a format string that takes width, height, the formatted pixel
                ' count (width times height) and the ratio text.
                SetText(String.Format(_Resources(1), TmpImage.Width, TmpImage.Height, Thumbnail.View.FormatPixelSize(TmpImage.Width * TmpImage.Height), tStr))
                ' Called only once the new image is in ImageView.
                ImageView_ZoomFactorChanged(False)
                TmpImage = Nothing
                ' Leaving here still runs the outer Finally, so the wait cursor is reset.
                Exit Sub
            Catch exA As ThreadAbortException
                ' Ist nicht ok, wird aber als sinvoll toleriert
                Exit Sub
            End Try
        Finally
            ' Runs on every path out of the method, including aborts and the early Returns.
            ThreadSaveUseWaitCursor(False)
        End Try
    End Sub

#End Region

#Region " Threadsave invocation "

    ''' <summary>
    ''' Delegate used to call SetTextClassic through Invoke.
    ''' </summary>
    Private Delegate Sub DSetText(ByVal StatusText As String)
    ''' <summary>
    ''' Called from the worker thread. Before the handle exists Invoke would throw, so the label is
    ''' set directly. After that, Invoke runs the update on the UI thread and blocks the caller
    ''' until it finishes.
    ''' </summary>
    Private Sub SetText(ByVal StatusText As String)
        If Not IsHandleCreated Then
            SetTextClassic(StatusText)
        Else
            Invoke(New DSetText(AddressOf SetTextClassic), New Object() {StatusText})
        End If
    End Sub

#End Region


#Region " Threadsave invocation "

    ''' <summary>
    ''' Only safe on the UI thread, or before the handle is created; SetText makes sure of that.
    ''' </summary>
    Private Sub SetTextClassic(ByVal StatusText As String)
        staSize.Text = StatusText
    End Sub

#End Region

#Region " Local & Global Resources "

#End Region

End Class
