Imports System.Threading

Imports RenraRia.Picture
Imports RenraRia.Picture.JPEG
Imports RenraRia.Picture.XMP
Imports RenraRia.Picture.Tiff
Imports RenraRia.MessageBox
Imports Accord.Vision

Partial Public Class ViewPicture
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource

    ' Alles für die Datei/Bild

    ' Stores the rescources handled by this Form

    Private Delegate Sub dgt_Start(ImageToShow As Image)
    ''' <summary>
    ''' Entry point for showing a new image, which may be called from a worker thread. With a window
    ''' handle the work is marshalled to the form's thread with Invoke; otherwise it runs directly.
    ''' </summary>
    Private Sub StartView(ByVal ImageToShow As Image)
        If Me.IsHandleCreated Then
            Me.Invoke(New dgt_Start(AddressOf StartView1), ImageToShow)
        Else
            Me.StartView1(ImageToShow)
        End If
    End Sub
    ''' <summary>
    ''' Sizes the window for the image, shows the image, then draws the Exif subject area as a
    ''' marker figure. Layout and view updates stay suspended for the whole sequence.
    ''' </summary>
    Private Sub StartView1(ByVal ImageToShow As Image)
        ' The critical region tells the host that an abort or failure here could affect other
        ' work; the view thread that calls this can be aborted when the page changes.
        Threading.Thread.BeginCriticalRegion()

        Try
            Me.SuspendLayout()

            Try
                ImageView.BeginUpdate()

                Try
                    ' The new image's size is passed explicitly because the view still holds the
                    ' previous image. On the very first image the view is still empty, so
                    ' ResizeView returns without resizing.
                    ResizeView(ImageToShow.Size, ResizeType.DiagonaleDefault)
                    ImageView.Image = ImageToShow

                    If _Exif IsNot Nothing Then
                        Dim ExifSubIFD As IFD = _Exif.GetIFDByDef(IFDPos.ExifIFD)

                        If ExifSubIFD IsNot Nothing Then
                            Dim AF_DROid As RenraRia.Picture.IFDTag = ExifSubIFD.Tag(ExifTag.SubjectArea)

                            If AF_DROid IsNot Nothing Then
                                ' Per Exif, SubjectArea holds two values for a point, three for a
                                ' circle with a diameter, and four for a rectangle with width and
                                ' height. Two values give a fixed 10 by 10 circle, three use the
                                ' third value for both sides, and four use the third and fourth
                                ' values as width and height. Any other length adds nothing.
                                Select Case AF_DROid.Length
                                    Case Is = 2
                                        Dim ExifSubject As UInt16() = DirectCast(AF_DROid.Value, UInt16())

                                        ImageView.AddFigure(New WPImage.CircleFigure(New Point(ExifSubject(0), ExifSubject(1)), New Size(10, 10), _MarkPen, "", False))
                                    Case Is = 3
                                        Dim ExifSubject As UInt16() = DirectCast(AF_DROid.Value, UInt16())

                                        ImageView.AddFigure(New WPImage.CircleFigure(New Point(ExifSubject(0), ExifSubject(1)), New Size(ExifSubject(2), ExifSubject(2)), _MarkPen, "", False))
                                    Case Is = 4
                                        Dim ExifSubject As UInt16() = DirectCast(AF_DROid.Value, UInt16())

                                        ImageView.AddFigure(New WPImage.RectangleFigure(New Point(ExifSubject(0), ExifSubject(1)), New Size(ExifSubject(2), ExifSubject(3)), _MarkPen, "", False))
                                End Select
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' Any failure while showing the image or reading the tag is reported together
                    ' with the exception text; EndUpdate still runs in the Finally block.
                    Message.Show(_Resources(13) & vbNewLine & ex.Message, "", eIcon.Exclamation, eButton.Ok, eButton.None, "")
                End Try
            Finally
                ImageView.EndUpdate(True)
            End Try

        Finally
            Me.ResumeLayout()
        End Try

        Threading.Thread.EndCriticalRegion()
    End Sub

    Private Sub tscImagePage_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tscImagePage.SelectedIndexChanged
        ' The tooltip repeats the selected page's full text, which the combo box may cut off.
        tscImagePage.ToolTipText = tscImagePage.GetItemText(tscImagePage.SelectedItem)
    End Sub

    ''' <summary>
    ''' Only a page choice the user commits loads a page. Any running view thread is aborted first;
    ''' then a new highest-priority thread, using the application's culture, receives the selected
    ''' index.
    ''' </summary>
    Private Sub tscImagePage_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles tscImagePage.SelectionChangeCommitted
        If _ViewThread IsNot Nothing AndAlso _ViewThread.IsAlive Then _ViewThread.Abort()
        _ViewThread = New Threading.Thread(AddressOf Thread3DSelectedIndexChanged)
        _ViewThread.CurrentCulture = My.Application.Culture
        _ViewThread.Priority = ThreadPriority.Highest
        _ViewThread.Start(tscImagePage.SelectedIndex)
    End Sub

    Private Delegate Sub dgs_ImageZoom(ByVal FitToView As Boolean)
    ''' <summary>
    ''' Refreshes the zoom percentage in the status box and, in fit mode, can refit the window
    ''' first. In fit mode the value shown is the effective factor from GetZoomFactor with a ")"
    ''' prefix, e.g. 0.375 shows ")37.5 %". A fixed factor such as 1.5 shows "150%". Errors are
    ''' ignored.
    ''' </summary>
    Private Sub ImageView_ZoomFactorChanged1(Optional ByVal FitToView As Boolean = True)
        Try
            Dim ZoomFactor As Double = ImageView.ZoomFactor

            Select Case ZoomFactor
                Case Is = -1
                    If FitToView Then
                        ' The empty size lets ResizeView use the current image size.
                        Dim s As Size

                        Try
                            ImageView.BeginUpdate()
                            ResizeView(s, ResizeType.DiagonaleDefault)
                        Finally
                            ImageView.EndUpdate(True)
                        End Try
                    End If

                    Me.txtStatus.Text = ")" & Math.Round(ImageView.GetZoomFactor * 100, 1) & " %"
                Case Else
                    Me.txtStatus.Text = Math.Round(ZoomFactor * 100, 1) & "%"
            End Select
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Wrapper that runs the update on the form's thread via Invoke when a handle exists.
    ''' </summary>
    Private Sub ImageView_ZoomFactorChanged(Optional ByVal FitToView As Boolean = True)
        If Me.IsHandleCreated Then
            Me.Invoke(New dgs_ImageZoom(AddressOf ImageView_ZoomFactorChanged1), FitToView)
        Else
            Me.ImageView_ZoomFactorChanged1(FitToView)
        End If
    End Sub

    ''' <summary>
    ''' Handler for the view's own zoom change; in fit mode it always refits.
    ''' </summary>
    Private Sub ImageView_ZoomFactorChanged(ByVal sender As Object, ByVal e As WPImage.WPImageEventArgs) Handles ImageView.ZoomFactorChanged
        ImageView_ZoomFactorChanged1(True)
    End Sub

#If False Then ' repeat: declared in another file of this class
    Private Enum ResizeType
        DiagonaleDefault
        WidthDefault
        HeigthDefault
    End Enum
#End If

    ''' <summary>
    ''' Resizes the window so the picture area matches the image's aspect ratio. It returns without
    ''' resizing while a resize from this method is already running, when the form is not in Normal
    ''' state, when no image is shown, or when zoom is not fit (-1). An empty ImageSize means the
    ''' shown image's size.
    ''' </summary>
    Private Function ResizeView(Optional ImageSize As Size = Nothing, Optional RType As ResizeType = ResizeType.DiagonaleDefault) As Boolean
        Dim s_image As Size

        If _Intern Then Exit Function
        If Me.WindowState <> FormWindowState.Normal OrElse ImageView.Image Is Nothing OrElse ImageView.ZoomFactor <> -1 Then Exit Function

        Try
            If ImageSize.IsEmpty Then ImageSize = ImageView.Image.Size
        Catch ex As NullReferenceException
            Return False
        End Try
        Select Case RType
            Case ResizeType.DiagonaleDefault
                ' Diagonal mode keeps the length of the picture area's diagonal and turns it to
                ' the image's angle. Example: an 800 by 553 picture area has a diagonal of about
                ' 972. For a 4000 by 3000 image the angle is atan(0.75), with cos 0.8 and sin 0.6,
                ' giving about 778 by 583 before borders and bars are added back.
                Dim l_win As Double = Math.Pow(Math.Pow(Me.ClientRectangle.Width, 2.0#) + Math.Pow(Me.ClientRectangle.Height - ToolStripPicture.Height - StatusStrip.Height, 2.0#), 0.5)
                Dim Alpha As Double = Math.Atan(ImageSize.Height / ImageSize.Width)

                s_image = New Size(CInt(Math.Cos(Alpha) * l_win) + (Me.Width - Me.ClientRectangle.Width), CInt(Math.Sin(Alpha) * l_win) + (Me.Height - Me.ClientRectangle.Height + ToolStripPicture.Height + StatusStrip.Height))

                ' If that width still reaches the minimum, the diagonal result stands; otherwise
                ' the current height is kept and the width is derived from the aspect ratio.
                If s_image.Width >= Me.MinimumSize.Width Then Exit Select

                Dim AspectRatio As Double = ImageSize.Width / ImageSize.Height

                s_image = New Size(CInt((Me.ClientRectangle.Height - ToolStripPicture.Height - StatusStrip.Height) * AspectRatio + (Me.Width - Me.ClientRectangle.Width)), Me.Height)
            ' Width mode keeps the window width and derives the height: the client width divided
            ' by the aspect ratio, plus borders and bars.
            Case ResizeType.WidthDefault
                Dim AspectRatio As Double = ImageSize.Width / ImageSize.Height

                s_image = New Size(Me.Width, CInt(Me.ClientRectangle.Width / AspectRatio + (Me.Height - Me.ClientRectangle.Height + ToolStripPicture.Height + StatusStrip.Height)))

                Exit Select
            ' Height mode keeps the window height and derives the width from the picture area's
            ' height times the aspect ratio.
            Case ResizeType.HeigthDefault
                Dim AspectRatio As Double = ImageSize.Width / ImageSize.Height

                s_image = New Size(CInt((Me.ClientRectangle.Height - ToolStripPicture.Height - StatusStrip.Height) * AspectRatio + (Me.Width - Me.ClientRectangle.Width)), Me.Height)
            Case Else
        End Select

        ' Whatever the mode, the result never goes below the form's minimum size.
        If s_image.Width < Me.MinimumSize.Width Then s_image.Width = Me.MinimumSize.Width
        If s_image.Height < Me.MinimumSize.Height Then s_image.Height = Me.MinimumSize.Height

        Try
            Me.SuspendLayout()

            Try
                ' _Intern is set while the size is applied because assigning Size raises OnResize,
                ' which calls ResizeView again; the guard at the top makes that nested call return
                ' at once.
                _Intern = True

                If Me.Size <> s_image Then Me.Size = s_image
            Finally
                _Intern = False
            End Try

        Finally
            Me.ResumeLayout(True)
        End Try

        Return True
    End Function

    ''' <summary>
    ''' A mouse resize begins, and the cursor tells which edge is dragged. The vertical sizing
    ''' cursor selects width mode, the horizontal one height mode, and anything else diagonal mode.
    ''' Layout and view updates stay suspended until OnResizeEnd.
    ''' </summary>
    Protected Overrides Sub OnResizeBegin(ByVal e As EventArgs)
        _ResizingByMouse = True
        Me.SuspendLayout()
        Select Case Me.Cursor
            Case Is = Cursors.SizeNS
                _ResizeType = ResizeType.WidthDefault
            Case Is = Cursors.SizeWE
                _ResizeType = ResizeType.HeigthDefault
            Case Else
                _ResizeType = ResizeType.DiagonaleDefault
        End Select
        ImageView.BeginUpdate()
        MyBase.OnResizeBegin(e)
    End Sub

    ''' <summary>
    ''' In fit mode, a mouse drag snaps the window to the image's proportions on each step and skips
    ''' the base handler; other resizes run the base handler and refit. With a fixed zoom, the base
    ''' handler is skipped during a drag. A maximized window always gets the base handler and a
    ''' repaint.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        Select Case ImageView.ZoomFactor
            Case Is = -1
                If _ResizingByMouse Then
                    Me.ResizeView(Nothing, _ResizeType)
                Else
                    MyBase.OnResize(e)
                    Me.ImageView_ZoomFactorChanged1(True)
                End If
            Case Else
                If Not _ResizingByMouse Then MyBase.OnResize(e)
        End Select
        If Me.WindowState = FormWindowState.Maximized Then
            MyBase.OnResize(e)

            ImageView.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Finishes a mouse resize. The base resize skipped during the drag runs once, then layout and
    ''' view updates resume, and the status is refreshed without refitting.
    ''' </summary>
    Protected Overrides Sub OnResizeEnd(ByVal e As EventArgs)
        MyBase.OnResize(e)
        MyBase.OnResizeEnd(e)
        ' The previous _Intern value is kept and restored, so this step leaves any enclosing
        ' ResizeView call undisturbed, while the resumed layout inside cannot trigger another
        ' snap.
        Dim l_Intern As Boolean = _Intern
        Try
            _Intern = True
            Me.ResumeLayout()
            ImageView.EndUpdate(True)
            ImageView_ZoomFactorChanged1(False)
        Finally
            _Intern = l_Intern
        End Try

        _ResizingByMouse = False
    End Sub

    ' Run when the txtstatus text box is enter
    Private Sub txtStatus_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStatus.Enter
        ' Select all text on the box
        txtStatus.TextBox.SelectAll()
    End Sub

    ' Run when the txtstatus box in pressed
    Private Sub txtStatus_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtStatus.KeyDown
        ' Find out what key was pressed
        Select Case e.KeyData
            ' The text is stripped of %, parentheses and outer spaces, then divided by 100. For
            ' example, ")37.5 %" becomes "37.5", Val gives 37.5, and the zoom becomes 0.375. Val
            ' stops at the first character it cannot read, so any trailing text is ignored.
            Case Is = Keys.Enter ' Enter Key

                ' Zoom Image by a percente
                If ImageView.Image Is Nothing Then
                    ' Delete text
                    txtStatus.Text = ""

                    ' Exit method
                    Exit Sub
                Else
                    ' Unterdrückt den Ton
                    e.SuppressKeyPress = True

                    ' Datei im Textbox soll er in eine Zahl konvertieren, testen ob es gelingt
                    ' Nimmt das % weg 
                    Dim Input As String = txtStatus.Text.Replace("%", String.Empty).Replace(")", String.Empty).Replace("(", String.Empty).Replace("-", "/").Trim

                    ' Empty input returns to fit mode.
                    If String.IsNullOrEmpty(Input) Then
                        ' Setzt das Bild wieder auf normal
                        ImageView.ZoomFactor = -1
                        Exit Sub
                    End If

                    ' Convert input to double
                    Dim InputDBL As Double = Val(Input)

                    ' Teilt den Wert auf die Prozent auf
                    InputDBL = InputDBL / 100

                    ' Umwandeln in das Zoomfaktor
                    ImageView.ZoomFactor = InputDBL
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Shows the raw picture coordinates under the mouse as "X;Y", updating the label only when the
    ''' text changes.
    ''' </summary>
    Private Sub ImageView_MousePositionAtPicture(ByVal sender As Object, ByVal e As MouseEventArgs) Handles ImageView.MousePositionAtPicture
        ' Zeigt die Rohe Position auf der Statusbar an
        Dim l_Text As String = e.Location.X.ToString & ";" & e.Location.Y

        If staMousePos.Text.Equals(l_Text) Then Exit Sub

        staMousePos.Text = l_Text
    End Sub

    ''' <summary>
    ''' Leaving the view clears the position so no stale coordinates remain.
    ''' </summary>
    Private Sub ImageView_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles ImageView.MouseLeave
        staMousePos.Text = ""
    End Sub

    Private Sub ImageView_FigureDrawed(ByVal sender As Object, ByVal e As WPImage.FigureItem) Handles ImageView.FigureDrawed
    End Sub

    ''' <summary>
    ''' Runs when the user finishes drawing or changing a figure, branching on its name. Marker
    ''' figures become a new region through NewRegion, MWG figures create or update their XMP
    ''' region, and anything else only starts the delayed save when changes are pending. The pending
    ''' draw element is cleared at the end in every case.
    ''' </summary>
    Private Sub ImageView_FigureReady(ByVal sender As Object, ByVal figure As WPImage.FigureItem) Handles ImageView.FigureReady
        If figure Is Nothing Then Exit Sub

        ' "".Equals(_DrawElement) is True only for an empty string, not for Nothing. Once this
        ' handler has reset _DrawElement to vbNullString, a placeholder-named figure does not take
        ' this branch.
        If figure.Name.Equals("") OrElse "".Equals(_DrawElement) AndAlso figure.Name.Equals("QŐɇ͓") Then
            If _dlgMWGRegion IsNot Nothing AndAlso _dlgMWGRegion.Visible Then _dlgMWGRegion.SetRegion(Nothing)
            ' For a placeholder-named figure, earlier unnamed markers are removed first so only
            ' one marker remains.
            If figure.Name.Equals("QŐɇ͓") Then ImageView.RemoveFiguresByName("")
            If _MarkPen IsNot Nothing Then figure.Pen = _MarkPen
            ' A figure without size comes from a plain click and is replaced by a 10 by 10 circle
            ' at the click point.
            If figure.Dimensions.IsEmpty Then
                ImageView.RemoveFigure(figure, False)
                ImageView.AddFigure(New WPImage.CircleFigure(Point.Round(figure.Origin), New Size(10, 10), _MarkPen, "", False))

                NewRegion(figure)
            Else
                figure.SetName("") ' Ergänzt zum Hinzufügen des Punktes zum Bild
                NewRegion(figure)
            End If
        ElseIf figure.Name.StartsWith("NŕɆ") OrElse figure.Name.Equals("QŐɇ͓") AndAlso Not String.IsNullOrEmpty(_DrawElement) AndAlso _DrawElement.StartsWith("NŕɆ") Then
            ' A region needs an XMP document. One is created on demand, marked as having an XMP
            ' header, and attached to the picture so the region is stored with it.
            If _XMP Is Nothing Then
                _XMP = New XMP.Document
                ' Alle XMP-Daten sind Valid 
                _XMP.hasXMPHeader = True

                ' PictureReader zuweisen
                _Picture.XMPDocument = _XMP
            End If

            ' Settings Right Orientation correction
            Dim _Rotation As RotateDegrees = RotateDegrees.Rotate_0

            Dim _RefSize As Size = Nothing

            ' Region coordinates refer to the stored, unrotated picture. For Tiff orientations of
            ' 90 or 270 degrees, width and height are swapped and the opposite rotation is
            ' applied. For example, a 4000 by 3000 picture with Rotate90 gets a reference size of
            ' 3000 by 4000 and Rotate_270.
            Select Case _Picture.Orientation
                Case TiffOrientation.Rotate90
                    _Rotation = RotateDegrees.Rotate_270
                    _RefSize = New Size(_Picture.Height, _Picture.Width)
                Case TiffOrientation.Rotate270
                    _Rotation = RotateDegrees.Rotate_90
                    _RefSize = New Size(_Picture.Height, _Picture.Width)
                Case Else
                    _RefSize = New Size(_Picture.Width, _Picture.Height)
            End Select

            ' A placeholder-named figure is a freshly drawn region: it takes the pending element's
            ' name and becomes a new MWG region.
            If figure.Name = "QŐɇ͓" Then  ' nur das neue Element updaten 
                figure.SetName(_DrawElement)

                ' Center and size are rounded up to whole pixels.
                Dim MWGRegion As New AFData With {.PictureSize = _RefSize, .AFCenter = Point.Ceiling(figure.Center), .AFSize = Size.Ceiling(figure.Dimensions)}
                MWGRegion = MWGRegion.Rotate(_Rotation)

                ' Circles store their width as both sides and are typed as circles.
                If TypeOf figure Is WPImage.CircleFigure Then MWGRegion.AFSize = New Size(CInt(figure.Dimensions.Width), CInt(figure.Dimensions.Width)) : MWGRegion._Type = AFData.DrawType.Circle

                Dim reg_X As XMP.MWGRegion = New XMP.MWGRegion(MWGRegion)

                Select Case _DrawElement
                    Case Is = ""
                        figure.Pen = _FacePenMWG
                        reg_X.Type = MWGRegionType.Face
                    Case Is = ""
                        figure.Pen = _PetPenMWG
                        reg_X.Type = MWGRegionType.Pet
                    Case Is = ""
                        figure.Pen = _BarCodePen

                        reg_X.Type = MWGRegionType.BarCode
                    Case Is = ""
                        figure.Pen = New Drawing.Pen(Color.FromArgb(128, Color.White))
                        reg_X.Type = MWGRegionType.Focus
                End Select

                ' The MWGFigureItem, named after the element plus "1", ties the drawn figure to
                ' its XMP region and update method.
                ImageView.AddFigure(New MWGFigureItem(Me, figure, reg_X, _DrawElement & "1", _XMLRegionUpdateMethod))
                If _dlgMWGRegion IsNot Nothing AndAlso _dlgMWGRegion.Visible Then _dlgMWGRegion.SetRegion(reg_X)

                ' Picture is markt as Focus Point
                If reg_X.Type = MWGRegionType.Focus Then
                    ' A focus region fires a full update at once so its data is current, and its
                    ' pen then shows whether that data is marked active. Focus regions mark only
                    ' XMP as changed; other regions mark both IPTC and XMP.
                    reg_X.FireUpdateEvent(XMP.MWGRegion.UpdateType.All)
                    Dim Result_Region As Tiff.AFData = reg_X.Data

                    Dim AFPreDefined As Boolean = Result_Region.Active
                    If AFPreDefined Then
                        figure.Pen = _AFPreDefinedGoodPen
                    Else
                        figure.Pen = New Pen(Color.FromArgb(128, Color.White))
                    End If

                    reg_X.Type = MWGRegionType.Focus

                    SetDirty(ChangeType.XMP)
                Else
                    SetDirty(ChangeType.IPTC Or ChangeType.XMP)
                End If
            Else
                ' An existing figure was moved or resized. The search finds the MWGFigureItem
                ' whose parent is this figure and recomputes its rounded center, size and
                ' reference size. The data is written back, and the picture marked dirty, only if
                ' one of these changed; the search stops at the first match.
                For Each MWGRegionData As MWGFigureItem In ImageView.GetFiguresByType(GetType(MWGFigureItem), False)
                    If MWGRegionData.ParentFigure Is figure Then
                        Dim ChangeReg As Boolean = False

                        Dim MWGRegion As AFData = MWGRegionData.Region.Data
                        Dim ChangeReg_X As Boolean = False
                        Dim FigureProperty As PointF

                        FigureProperty = figure.Center

                        If MWGRegion.AFCenter <> Point.Ceiling(FigureProperty) Then
                            MWGRegion.AFCenter = Point.Ceiling(FigureProperty)
                            ChangeReg_X = True
                        End If
                        If MWGRegion.AFSize <> Size.Ceiling(figure.Dimensions) Then
                            MWGRegion.AFSize = Size.Ceiling(figure.Dimensions)
                            ChangeReg_X = True
                        End If

                        If MWGRegion.PictureSize <> _RefSize Then
                            MWGRegion.PictureSize = _RefSize
                            ChangeReg_X = True
                        End If
                        MWGRegion = MWGRegion.Rotate(_Rotation)

                        If ChangeReg_X Then
                            MWGRegionData.Region.Data = MWGRegion

                            SetDirty(ChangeType.IPTC Or ChangeType.XMP)
                        End If

                        Exit For
                    End If
                Next
            End If
        ElseIf _Dirty <> ChangeType.Nothing Then
            ' Nothing region-related happened; if unsaved changes exist, the save timer starts so
            ' they are saved after a delay.
            SaveTimer.Start()
        End If

        _DrawElement = vbNullString
    End Sub

    ''' <summary>
    ''' Brings an MWG region in line with its parent figure's current position and size, deriving
    ''' the reference size and rotation from the picture's orientation as FigureReady does. Data is
    ''' written and the picture marked dirty only when the center, size or reference size changed.
    ''' </summary>
    Private Sub SetCoordinatesMWGFigureItem(ByVal MWGFigureItem_X As MWGFigureItem)
        Dim _Rotation As RotateDegrees = RotateDegrees.Rotate_0
        Dim _RefSize As Size = Nothing

        Select Case _Picture.Orientation
            Case TiffOrientation.Rotate90
                _Rotation = RotateDegrees.Rotate_270
                _RefSize = New Size(_Picture.Height, _Picture.Width)
            Case TiffOrientation.Rotate270
                _Rotation = RotateDegrees.Rotate_90
                _RefSize = New Size(_Picture.Height, _Picture.Width)
            Case Else
                _RefSize = New Size(_Picture.Width, _Picture.Height)
        End Select

        Dim FigureItem_X As WPImage.FigureItem = MWGFigureItem_X.ParentFigure

        Dim ChangeReg As Boolean = False
        Dim MWGRegion As AFData = MWGFigureItem_X.Region.Data
        Dim ChangeReg_X As Boolean = False

        Dim FigureProperty As PointF
        FigureProperty = FigureItem_X.Center

        If MWGRegion.AFCenter <> Point.Ceiling(FigureProperty) Then
            MWGRegion.AFCenter = Point.Ceiling(FigureProperty)
            ChangeReg_X = True
        End If
        If MWGRegion.AFSize <> Size.Ceiling(FigureItem_X.Dimensions) Then
            MWGRegion.AFSize = Size.Ceiling(FigureItem_X.Dimensions)
            ChangeReg_X = True
        End If

        If MWGRegion.PictureSize <> _RefSize Then
            MWGRegion.PictureSize = _RefSize
            ChangeReg_X = True
        End If
        MWGRegion = MWGRegion.Rotate(_Rotation)

        If ChangeReg_X Then
            MWGFigureItem_X.Region.Data = MWGRegion

            SetDirty(ChangeType.IPTC Or ChangeType.XMP)
        End If
    End Sub

    ''' <summary>
    ''' Same update as the other overload, but the caller supplies the reference size and rotation,
    ''' so one orientation check can serve many regions.
    ''' </summary>
    Private Sub SetCoordinatesMWGFigureItem(ByVal MWGFigureItem_X As MWGFigureItem, ByVal _RefSize As Size, ByVal _Rotation As RotateDegrees)
        Dim FigureItem_X As WPImage.FigureItem = MWGFigureItem_X.ParentFigure

        Dim ChangeReg As Boolean = False
        Dim MWGRegion As AFData = MWGFigureItem_X.Region.Data
        Dim ChangeReg_X As Boolean = False

        Dim FigureProperty As PointF
        FigureProperty = FigureItem_X.Center

        If MWGRegion.AFCenter <> Point.Ceiling(FigureProperty) Then
            MWGRegion.AFCenter = Point.Ceiling(FigureProperty)
            ChangeReg_X = True
        End If
        If MWGRegion.AFSize <> Size.Ceiling(FigureItem_X.Dimensions) Then
            MWGRegion.AFSize = Size.Ceiling(FigureItem_X.Dimensions)
            ChangeReg_X = True
        End If

        If MWGRegion.PictureSize <> _RefSize Then
            MWGRegion.PictureSize = _RefSize
            ChangeReg_X = True
        End If
        MWGRegion = MWGRegion.Rotate(_Rotation)

        If ChangeReg_X Then
            MWGFigureItem_X.Region.Data = MWGRegion
            SetDirty(ChangeType.IPTC Or ChangeType.XMP)
        End If
    End Sub

End Class
