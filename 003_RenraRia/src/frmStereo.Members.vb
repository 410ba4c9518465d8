#Region " Option Statements "


Option Strict On
Option Explicit On
Option Infer On

#End Region

#Region " Imports "

Imports System.Drawing

#End Region

Partial Public Class frmStereo
    Inherits Form
    Implements RenraRia.Localization.ILocalizationResource

#Region "Membervariables"

    ''' <summary>
    ''' Collects the groups and controls whose settings are read from AppFunctions.PropertyFile by
    ''' Load in Init and written back by Save in OnFormClosing.
    ''' </summary>
    Private _Init As RenraRia.Initialization.InitClasses
    ''' <summary>
    ''' Die Grafik.
    ''' </summary>
    ''' <remarks></remarks>
    Private _LeftImage, _RightImage As RenraRia.Picture.Picture
    ''' <summary>
    ''' These are the page or part numbers of the two halves inside their pictures, as filled by
    ''' Get3DSingleImages, with -1 meaning no number. CaptionPicture shows a number only when it is
    ''' above -1. For split or 3D pictures, _LeftImage and _RightImage refer to the same Picture.
    ''' </summary>
    Private _LeftImageNr As Integer = -1
    Private _RightImageNr As Integer = -1
    ''' <summary>
    ''' Steuert, ob die Grafik verändert wurde.
    ''' </summary>
    ''' <remarks></remarks>
    Private _Dirty As Boolean = False

    ''' <summary>
    ''' Holds -1 after the view got a new image; otherwise it holds the last zoom factor other than
    ''' -1 reported by the view.
    ''' </summary>
    Private _LeftZoomFaktor As Double = -1
    Private _RightZoomFaktor As Double = -1

    ''' <summary>
    ''' The window title as designed, taken in Init before any call to Caption. Caption always
    ''' builds the title from it, so suffixes never pile up.
    ''' </summary>
    Private _CaptionText As String

#End Region

#Region "ILocalizationResource"

    ''' <summary>
    ''' Without an explicitly set culture, the application culture decides. A name starting with the
    ''' fixed prefix returns that prefix; any other returns an empty name.
    ''' </summary>
    Private Function GetCurrentCultureName() As String Implements RenraRia.Localization.ILocalizationResource.GetCurrentCultureName

        If _CurrentCultureName Is Nothing Then
            If My.Application.Culture.Name.StartsWith("fŤ") Then
                Return "fŤ"
            End If
            Return ""
        End If
        Return _CurrentCultureName

    End Function

    ''' <summary>
    ''' Names always come from LocalText, in declaration order. Values are a Clone of the active
    ''' texts, so the caller cannot change _Resources through the array; when no texts are set yet,
    ''' they are the built-in texts of the current culture. Returns True in every case.
    ''' </summary>
    Private Function GetCultureData(CultureName As String, ByRef Names As String(), ByRef Values As String()) As Boolean Implements RenraRia.Localization.ILocalizationResource.GetCultureData

        Names = [Enum].GetNames(GetType(LocalText))
        If _Resources IsNot Nothing Then
            Values = CType(_Resources.Clone, String())
        Else
            Values = GetLocalResources(GetCurrentCultureName(), Nothing)
        End If
        Return True

    End Function

    ''' <summary>
    ''' Starts from the built-in texts of CultureName and overwrites each entry whose name parses as
    ''' a LocalText member, using that member's value as the index. Names and Values are paired by
    ''' position, and names that do not parse are skipped. The merged array then becomes the active
    ''' set, and CultureName the current culture.
    ''' </summary>
    Private Function SetCultureData(CultureName As String, Names As String(), Values As String()) As Boolean Implements RenraRia.Localization.ILocalizationResource.SetCultureData

        Dim AllNames As String() = [Enum].GetNames(GetType(LocalText))
        Dim Resources As String() = GetLocalResources(CultureName, Nothing)
        For i As Integer = 0 To Names.GetUpperBound(0)
            Dim Key As LocalText
            If [Enum].TryParse(Of LocalText)(Names(i), Key) Then
                Resources(Key) = Values(i)
            End If
        Next
        _CurrentCultureName = CultureName
        _Resources = Resources
        Return True

    End Function

    ''' <summary>
    ''' First tries the resource section stored for this culture and class, with the culture-neutral
    ''' built-in texts passed as defaults; when that yields texts, the culture becomes current.
    ''' Otherwise the built-in texts are loaded with the requested and the previous culture name,
    ''' and _CurrentCultureName keeps its old value.
    ''' </summary>
    Private Sub SetCurrentCultureName(CultureName As String) Implements RenraRia.Localization.ILocalizationResource.SetCurrentCultureName

        If _LocalizationBase IsNot Nothing Then
            Dim Section As INI.Section = _LocalizationBase.LoadResourceDataSection(CultureName, GetResourceClassName())
            If Section IsNot Nothing Then
                _Resources = RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(Section, [Enum].GetNames(GetType(LocalText)), GetLocalResources("", Nothing))
                If _Resources IsNot Nothing Then
                    _CurrentCultureName = CultureName
                    Return
                End If
            End If
        End If
        _Resources = GetLocalResources(CultureName, _CurrentCultureName)

    End Sub

#End Region

#Region "Konstruktoren"

    ''' <summary>
    ''' Init must follow InitializeComponent, because it reads and changes the designer-created
    ''' controls.
    ''' </summary>
    Public Sub New(Source As Thumbnail.View)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        _Source = Source
        Init()

    End Sub

    Private Sub Init()

        ' Set before _Init.Load, so a selection restored by Load can replace this default of index
        ' 1.
        cmbOrientation.SelectedIndex = 1
        ' Standardwert.
        _CaptionText = Me.Text

        Me.HelpProvider.HelpNamespace = AppFunctions.HelpProvider
        ' Each Add below registers one group or control, and Load applies the stored values only
        ' after all of them are registered.
        _Init = New RenraRia.Initialization.InitClasses(Me, AppFunctions.PropertyFile, "", Nothing)

        _Init.Add(DirectCast(grpAll, RenraRia.Initialization.Initable))
        _Init.Add(DirectCast(grpStereoProperties, RenraRia.Initialization.Initable))
        _Init.Add(DirectCast(grpJPS, RenraRia.Initialization.Initable))
        _Init.Add(DirectCast(grpAdjust, RenraRia.Initialization.Initable))
        _Init.Add(DirectCast(tlpGrpProperties, RenraRia.Initialization.Initable))
        _Init.Add(chkHalfSize)
        _Init.Add(chkJPEGNewCompress)
        _Init.Add(numQuality)
        _Init.Add(numDistance)
        _Init.Add(numLeftAngle)
        _Init.Add(numRightAngle)
        _Init.Add(numSeparation)
        _Init.Add(CType(cmbOrientation, ComboBox))
        _Init.Add(CType(cmb3DView, ComboBox))
        _Init.Load()

        ' Diese Gruppe wird zur Zeit nicht benötigt.
        grpAdjust.Visible = False
        ' The hidden group is placed into the table layout at column 0, row 3, but only when it
        ' has no parent yet.
        If grpAdjust.Parent Is Nothing Then
            tlpGrpProperties.Controls.Add(grpAdjust)
            tlpGrpProperties.SetCellPosition(grpAdjust, New TableLayoutPanelCellPosition(0, 3))
        End If

        btnCrop.Enabled = True

        img3DView.OriginPosition = ContentAlignment.TopLeft

    End Sub

    ''' <summary>
    ''' Selecting index 0 can raise SelectedIndexChanged, so SetView3D may run before any picture is
    ''' loaded; it then returns because the views are empty. LoadFromSource(Nothing) afterwards
    ''' takes the picture from the thumbnail view and draws the 3D view itself.
    ''' </summary>
    Private Sub FormLoad(sender As Object, e As EventArgs) Handles Me.Load

        cmb3DView.SelectedIndex = 0
        LoadFromSource(Nothing)

    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)

        ' Settings are saved before the base call raises FormClosing, so they are written even
        ' when a FormClosing handler cancels the close.
        _Init.Save()
        MyBase.OnFormClosing(e)

    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)

        ' Quelle freigeben.
        _Source = Nothing
        ' The views are emptied before the pictures are disposed, so none of them still shows an
        ' image taken from a disposed picture.
        imgLeft.Image = Nothing
        imgRight.Image = Nothing
        img3DView.Image = Nothing
        Try
            ' _RightImage can refer to the same Picture as _LeftImage, so the second Dispose may
            ' meet an object already disposed. Any exception from either call is ignored, and the
            ' fields are cleared afterwards.
            If _LeftImage IsNot Nothing Then
                _LeftImage.Dispose()
            End If
            If _RightImage IsNot Nothing Then
                _RightImage.Dispose()
            End If

        Catch
        End Try
        _LeftImage = Nothing
        _RightImage = Nothing
        _LeftImageNr = -1
        _RightImageNr = -1

        MyBase.OnFormClosed(e)

    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Loads the picture to work on: a given file first, otherwise the first selected file of the
    ''' thumbnail view, or its focused file when nothing is selected. Without a file and without a
    ''' source, the call returns at once. Local files must exist; files with another access type are
    ''' opened without that check. Any early return leaves fields and views as they were.
    ''' </summary>
    Public Sub LoadFromSource(Optional File As RenraRia.File.FileInfo = Nothing)

        Dim IsFile As Boolean = False
        If File IsNot Nothing Then
            IsFile = True ' the file handed in is loaded (the source view is asked only without one)
        ElseIf _Source Is Nothing Then
            Exit Sub
        End If

        Dim Files As RenraRia.File.FileInfo() = New RenraRia.File.FileInfo() {}
        If IsFile Then
            If File.AccessType <> RenraRia.File.AccessType.Local OrElse IO.File.Exists(File.FullName) Then
                _LeftImage = New RenraRia.Picture.Picture(File, False, False)
            Else
                Return
            End If
        Else
            ' Files keeps the selection, so a second selected file can become the right picture in
            ' the 2D branch below; with a given file, Files stays empty.
            Files = _Source.SelectedFiles
            If Files.Length > 0 Then
                _LeftImage = New RenraRia.Picture.Picture(Files(0), False, False)
            Else
                Dim Info As Thumbnail.PictureInfo = Nothing
                Dim focusFile As RenraRia.File.FileInfo = _Source.GetFileFocus(Info)
                If focusFile Is Nothing Then
                    Return
                End If
                File = focusFile
                If String.IsNullOrEmpty(File.FullName) Then
                    Return
                End If
                _LeftImage = New RenraRia.Picture.Picture(File, False, False)
            End If
        End If

        ' Grafik zur Veranschaulichung der Eigenschaften.
        If _LeftImage.Is3D Then
            btnSideBySide.Checked = False
            btnSideBySide.Enabled = False
            Dim Left, Right As Bitmap
            Left = Nothing
            Right = Nothing
            _LeftImage.Get3DSingleImages(Left, Right, _LeftImageNr, _RightImageNr, RenraRia.Picture.Type.[Nothing], -1)
            imgLeft.BeginUpdate()
            imgRight.BeginUpdate()
            imgLeft.Image = Left
            imgRight.Image = Right
            imgLeft.EndUpdate(True)
            imgRight.EndUpdate(True)
            _RightImage = _LeftImage
            Select Case _LeftImage.ImageType
                Case RenraRia.Picture.Type.MPO
                    ' For MPO files, the views are replaced by the pictures of the chosen pages.
                    ' Convergence angles and baseline length are read from each page's MP property
                    ' IFD, converting the Bruch tag values to Double and then Decimal. A missing
                    ' angle tag gives 0, a missing baseline tag leaves numDistance unchanged, and
                    ' only the left page supplies the baseline.
                    Dim mpo As RenraRia.Picture.JPEG = CType(_LeftImage.SourceClass, RenraRia.Picture.JPEG)
                    Dim page As RenraRia.Picture.JPEG = mpo.Page(_LeftImageNr)
                    imgLeft.Image = page.Picture
                    Dim propertyIFD As RenraRia.Picture.IFD = page.MPOPropertyIFD
                    If propertyIFD.TagExists(RenraRia.Picture.ExifTag.MPConvergenceAngle) Then
                        numLeftAngle.Value = CDec(CType(propertyIFD.Tag(RenraRia.Picture.ExifTag.MPConvergenceAngle).Value, RenraRia.Types.Bruch).ToDouble)
                    Else
                        numLeftAngle.Value = 0
                    End If
                    If propertyIFD.TagExists(RenraRia.Picture.ExifTag.MPBaselineLength) Then
                        numDistance.Value = CDec(CType(propertyIFD.Tag(RenraRia.Picture.ExifTag.MPBaselineLength).Value, RenraRia.Types.Bruch).ToDouble)
                    End If
                    propertyIFD = Nothing
                    page = Nothing
                    page = mpo.Page(_RightImageNr)
                    imgRight.Image = page.Picture
                    propertyIFD = page.MPOPropertyIFD
                    If propertyIFD.TagExists(RenraRia.Picture.ExifTag.MPConvergenceAngle) Then
                        numRightAngle.Value = CDec(CType(propertyIFD.Tag(RenraRia.Picture.ExifTag.MPConvergenceAngle).Value, RenraRia.Types.Bruch).ToDouble)
                    Else
                        numRightAngle.Value = 0
                    End If
                    propertyIFD = Nothing
                    page = Nothing
                Case Else
                    ' Other 3D types get the fixed defaults also used for 2D pictures: left angle
                    ' 0, right angle 2.2, distance 0.075.
                    numLeftAngle.Value = 0
                    numRightAngle.Value = CDec(2.2)
                    numDistance.Value = CDec(0.075)
            End Select

        Else

            btnSideBySide.Enabled = True
            ' A 2D picture shows its first bitmap and resets the angles and distance to the same
            ' defaults.
            imgLeft.Image = _LeftImage.Bitmap(0) ' the picture itself: the stereo picture is made from what the two views hold
            numLeftAngle.Value = 0
            numRightAngle.Value = CDec(2.2)
            numDistance.Value = CDec(0.075)
            If btnSideBySide.Checked Then

                Dim Left, Right As Bitmap
                Left = Nothing
                Right = Nothing
                _RightImage = _LeftImage
                ' Side-by-side splits the single picture as a button click does, except that
                ' orientation index 1 requests JPS here and any other index requests parallel;
                ' btnHalfSide selects 2, else 1.
                _LeftImage.Get3DSingleImages(Left, Right, _LeftImageNr, _RightImageNr,
                    If(CType(cmbOrientation, ComboBox).SelectedIndex = 1, RenraRia.Picture.Type.JPS, RenraRia.Picture.Type.StereoSBSParallel),
                    If(btnHalfSide.Checked, 2, 1))
                imgLeft.Image = Left
                imgRight.Image = Right
            Else
                ' Without side-by-side, a second selected file becomes the right picture; with
                ' fewer than two files, the right field and view keep what they held before.
                _LeftImageNr = -1

                If Files.Length > 1 Then
                    _RightImage = New RenraRia.Picture.Picture(Files(1), False, False)
                    imgRight.Image = _RightImage.Bitmap(0)
                    _RightImageNr = -1
                End If
            End If

        End If

        ' The 3D view and caption are rebuilt last, once both views and the number fields hold
        ' their final values.
        SetView3D(CType(CType(cmb3DView, ComboBox).SelectedIndex, View3DFaktor))
        CaptionPicture()

    End Sub

    ''' <summary>
    ''' Empty or Nothing restores the base title; any other text is appended after " &gt;&gt; ", so
    ''' base title T and text X give "T &gt;&gt; X".
    ''' </summary>
    Public Sub Caption(Text As String)

        If String.IsNullOrEmpty(Text) Then
            Me.Text = _CaptionText
        Else
            Me.Text = _CaptionText & " >> " & Text
        End If

    End Sub

    ''' <summary>
    ''' Builds a summary of the left side: file name and, when set, number, then ", 3D: ". The right
    ''' side follows as a file name, as a number only when the right picture is Nothing but a number
    ''' is set, or as a fixed marker text. Example: a.mpo on both sides with numbers 0 and 1 gives
    ''' "1. a.mpo; Nr: 0, 3D:     2. a.mpo; Nr: 1\".
    ''' </summary>
    Public Sub CaptionPicture()

        Dim captionText As String

        If _LeftImage IsNot Nothing Then
            captionText = "1. " & IO.Path.GetFileName(_LeftImage.FileName)
            If _LeftImageNr > -1 Then
                captionText = captionText & "; Nr: " & _LeftImageNr.ToString
            End If
            captionText &= ", 3D: "
        Else
            captionText = "Nothing"
        End If
        If _RightImage IsNot Nothing Then

            captionText = captionText & "    2. " & IO.Path.GetFileName(_RightImage.FileName)
            If _RightImageNr > -1 Then
                captionText = captionText & "; Nr: " & _RightImageNr.ToString
            End If
            captionText &= "\"
        ElseIf _RightImageNr <> -1 Then
            captionText = captionText & "    2. " & _RightImageNr & "\"
        Else
            captionText &= "Xįɜ"
        End If

        Caption(captionText)

    End Sub

    ''' <summary>
    ''' Datei auswählen.
    ''' </summary>
    ''' <param name="FileName">Ein bereits vorgegebener kompletter Dateiname.</param>
    ''' <returns>Der ausgewählte kopmlette Dateiname oder Nothing.</returns>
    ''' <remarks></remarks>
    Private Function SelectFile(FileName As String) As String

        ' Title and filter come from _Resources(2) and _Resources(3), the OFDTitle and OFDFilter
        ' texts, and a preset name also sets the start folder. Returns the chosen full name, or
        ' Nothing when the dialog is cancelled.
        Using diag As New OpenFileDialog

            With diag
                .Title = _Resources(2)
                .FileName = FileName
                ' Dateifilter zusammsetzen.
                .Filter = _Resources(3)
                ' Pfad der bereits geöffneten Datei.
                If Not String.IsNullOrEmpty(FileName) Then
                    .InitialDirectory = IO.Path.GetDirectoryName(FileName)
                    ' Standard Extension setzen.
                    Dim extension As String = IO.Path.GetExtension(FileName).ToLower
                    Select Case extension
                        Case "*.jpg"
                            .FilterIndex = 2
                        Case "*.jpeg"
                            .FilterIndex = 3
                        Case "*.jfif"
                            .FilterIndex = 4
                        Case "*.jps"
                            .FilterIndex = 5
                        Case "*.mpo"
                            .FilterIndex = 6
                        Case "*.mpp"
                            .FilterIndex = 7
                        Case "*.gif"
                            .FilterIndex = 8
                        Case Else
                            .FilterIndex = 1
                    End Select
                Else
                    .FilterIndex = 1
                End If

                .RestoreDirectory = True

                .AddExtension = True
                .DefaultExt = "jpg"

                .AutoUpgradeEnabled = True
                .CheckFileExists = True
                .CheckPathExists = True
                .DereferenceLinks = True
                .Multiselect = False
                .SupportMultiDottedExtensions = True
                .ValidateNames = True

                If .ShowDialog(Me) = DialogResult.OK Then
                    ' Ausgewählte Datei.
                    Return .FileName
                End If

            End With

        End Using

        Return Nothing

    End Function

    ''' <summary>
    ''' Ermittelt den Namen einer zu speichernden Datei.
    ''' </summary>
    ''' <param name="FileName">Kompletter Datei- und Pfadname der vorhandenen Datei.</param>
    ''' <param name="Extension">Kompletter Extension der vorhandenen Datei.</param>
    ''' <param name="Type">Das Zieldateiformat.</param>
    ''' <param name="QualityJPEG">Die neue Qualität der Datei (JPEG only).</param>
    ''' <returns>Der komplette Dateiname einer gespeicherten oder Nothing.</returns>
    ''' <remarks></remarks>
    Private Function SaveAs(FileName As String,
                            Extension As String,
                            Type As RenraRia.Picture.Type,
                            Optional ByRef QualityJPEG As Integer = -1) As String

        ' The suggested name is the untitled text _Resources(5), or the old name in its folder
        ' without its extension. Trailing copies of Extension are then removed and one is
        ' appended. Example: "dir\a.jps.jps" with ".jps" gives "dir\a.jps", is stripped to
        ' "dir\a", and ends as "dir\a.jps".
        Using diag As New SaveFileDialog

            With diag
                If String.IsNullOrEmpty(FileName) Then
                    FileName = _Resources(5)
                Else
                    .InitialDirectory = IO.Path.GetDirectoryName(FileName)
                    FileName = IO.Path.Combine(.InitialDirectory, IO.Path.GetFileNameWithoutExtension(FileName))
                End If
                ' Vorhandene Extension entfernen.
                While FileName.EndsWith(Extension)
                    FileName = FileName.Substring(0, FileName.Length - Extension.Length)
                End While
                ' Neue Extension ergänzen.
                FileName &= Extension
                .FileName = FileName
                ' MPO offers the SFDJPEGFilter text _Resources(6); WebP and all other types offer
                ' the SFDFilter text _Resources(7), preselecting entry 4 or 3. FilterIndex counts
                ' from 1.
                Select Case Type
#If False Then ' no PSD or TGA picture type in this version (RenraRia.Picture.Type)
                    Case RenraRia.Picture.Type.PSD
                        .Filter = _Resources(6)
                        .FilterIndex = 1
                        .DefaultExt = "psd"
                    Case RenraRia.Picture.Type.TGA
                        .Filter = _Resources(7)
                        .FilterIndex = 3
                        .DefaultExt = "psd"
#End If
                    Case RenraRia.Picture.Type.MPO
                        .Filter = _Resources(6)
                        .DefaultExt = "psd"
                        .FilterIndex = 1
                    Case RenraRia.Picture.Type.WebP
                        .Filter = _Resources(7)
                        .FilterIndex = 4
                        .DefaultExt = "webp"
                    Case Else
                        .Filter = _Resources(7)
                        .FilterIndex = 3
                        .DefaultExt = "psd"
                End Select

                .Title = _Resources(4)

                ' Dialogoptionen setzen:
                .RestoreDirectory = True

                .AddExtension = True

                .AutoUpgradeEnabled = True
                .OverwritePrompt = True
                .CheckPathExists = True
                .DereferenceLinks = True
                .SupportMultiDottedExtensions = True
                .ValidateNames = True

                Select Case .ShowDialog(Me)
                    Case DialogResult.OK
                        ' On OK, the filter entry picked decides QualityJPEG: for other types,
                        ' entries 1 to 4 give 80, 90, 97 and 99; for WebP, entries 5 and 6 give 0
                        ' and 1. MPO and any other entry leave the caller's value, -1 by default.
                        ' Cancel returns Nothing and leaves QualityJPEG untouched.
                        Select Case Type
                            Case RenraRia.Picture.Type.MPO
                            Case RenraRia.Picture.Type.WebP
                                Select Case .FilterIndex
                                    Case 5
                                        QualityJPEG = 0
                                    Case 6
                                        QualityJPEG = 1
                                End Select
                            Case Else
                                Select Case .FilterIndex
                                    Case 1
                                        QualityJPEG = 80
                                    Case 2
                                        QualityJPEG = 90
                                    Case 3
                                        QualityJPEG = 97
                                    Case 4
                                        QualityJPEG = 99
                                End Select
                        End Select
                        Return .FileName
                End Select
            End With

        End Using

        Return Nothing

    End Function

    Private Sub EnadisTools(Value As Boolean)

        Me.UseWaitCursor = Value

        SendMessage(Me.Handle, 32, Me.Handle.ToInt32, 1)

    End Sub

    ''' <summary>
    ''' Ein Bild anzeigen.
    ''' </summary>
    ''' <param name="Image">Das Bild.</param>
    ''' <remarks></remarks>
    Private Sub Image3DView(Image As Image)

        ' The nested Try blocks make EndUpdate and ResumeLayout run even when the assignment
        ' fails. Such a failure is shown with the MsgBoxErrorLoadSingleImage text _Resources(8),
        ' filled with the exception message.
        Threading.Thread.BeginCriticalRegion()
        Try

            Me.SuspendLayout()
            Try

                img3DView.BeginUpdate()
                Try

                    img3DView.Image = Image

                Catch ex As Exception

                    RenraRia.MessageBox.Message.Show(String.Format(_Resources(8), ex.Message),
                                                       "",
                                                       RenraRia.MessageBox.eIcon.Exclamation,
                                                       RenraRia.MessageBox.eButton.Ok,
                                                       RenraRia.MessageBox.eButton.None,
                                                       "")

                End Try

            Finally

                img3DView.EndUpdate(True)

            End Try

        Finally

            Me.ResumeLayout()

        End Try
        Threading.Thread.EndCriticalRegion()

    End Sub

    ''' <summary>
    ''' Zweites Bild anzeigen (Kleine Grafik).
    ''' </summary>
    ''' <param name="ImageL">Das Bild.</param>
    ''' <param name="ImageR">Das zweite Bild.</param>
    ''' <remarks></remarks>
    Private Sub Image3DView(ImageL As Image, ImageR As Image)

        ' Shows the left image as the base and lays the right image over it as an unmarked picture
        ' figure with a red pen. The point passed is the adjust offset plus half the image size:
        ' offset (10, 20) with an 800 × 600 image gives (410, 320).
        Threading.Thread.BeginCriticalRegion()
        Try

            Me.SuspendLayout()
            Try

                img3DView.BeginUpdate()
                Try

                    img3DView.Image = ImageL

                    ' Ergänzen.
                    img3DView.AddFigure(New WPImage.PictureFigure(New Point(CInt(numAdjustX.Value) + (ImageR.Width >> 1), CInt(numAdjustY.Value) + (ImageR.Height >> 1)),
                                                                  ImageR.Size, Pens.Red, "", False) With {.Image = ImageR, .MarkSelection = False})

                Catch ex As Exception

                    RenraRia.MessageBox.Message.Show(String.Format(_Resources(8), ex.Message),
                                                       "",
                                                       RenraRia.MessageBox.eIcon.Exclamation,
                                                       RenraRia.MessageBox.eButton.Ok,
                                                       RenraRia.MessageBox.eButton.None,
                                                       "")

                End Try

            Finally

                img3DView.EndUpdate(True)

            End Try

        Finally

            Me.ResumeLayout()

        End Try
        Threading.Thread.EndCriticalRegion()

    End Sub

    ''' <summary>
    ''' Zweites Bild anzeigen (Kleine Grafik).
    ''' </summary>
    ''' <param name="Image">Das Bild.</param>
    ''' <param name="Position">Die Position.</param>
    ''' <remarks></remarks>
    Private Sub Image3DView(Image As Image, Position As Point)

        ' Works like the overlay overload, but marks the area with an empty red rectangle of the
        ' image's size at Position plus half that size instead of drawing a second image.
        Threading.Thread.BeginCriticalRegion()
        Try

            Me.SuspendLayout()
            Try

                img3DView.BeginUpdate()
                Try

                    img3DView.Image = Image

                    ' Ergänzen.
                    img3DView.AddFigure(New WPImage.RectangleFigure(New Point(Position.X + (Image.Width >> 1), Position.Y + (Image.Height >> 1)),
                                                                    Image.Size, Pens.Red, "", False))

                Catch ex As Exception

                    RenraRia.MessageBox.Message.Show(String.Format(_Resources(8), ex.Message),
                                                       "",
                                                       RenraRia.MessageBox.eIcon.Exclamation,
                                                       RenraRia.MessageBox.eButton.Ok,
                                                       RenraRia.MessageBox.eButton.None,
                                                       "")

                End Try

            Finally

                img3DView.EndUpdate(True)

            End Try

        Finally

            Me.ResumeLayout()

        End Try
        Threading.Thread.EndCriticalRegion()

    End Sub

    ''' <summary>
    ''' Zeigt die 3D-Ansicht aus linkem und rechtem Bild in der gewählten Art.
    ''' </summary>
    Private Sub SetView3D(ByVal Mode As View3DFaktor)
        ' TryCast makes a non-Bitmap image count as missing. Left2D and Right2D show one side and
        ' need only that side; every other mode needs both bitmaps and otherwise keeps the current
        ' view.
        Dim LeftBitmap As Bitmap = TryCast(imgLeft.Image, Bitmap), RightBitmap As Bitmap = TryCast(imgRight.Image, Bitmap)
        Select Case Mode
            Case View3DFaktor.None
                Exit Sub
            Case View3DFaktor.Left2D
                If LeftBitmap IsNot Nothing Then Image3DView(LeftBitmap)
                Exit Sub
            Case View3DFaktor.Right2D
                If RightBitmap IsNot Nothing Then Image3DView(RightBitmap)
                Exit Sub
        End Select
        If LeftBitmap Is Nothing OrElse RightBitmap Is Nothing Then Exit Sub
        Dim View As Image = Nothing
        Try
            ' Each named mode builds one new image from both bitmaps with Work3D. AdjustEdge,
            ' Adjust and any unlisted value fall to Case Else and show the right bitmap laid over
            ' the left.
            Select Case Mode
                Case View3DFaktor.Spezial3D : View = RenraRia.Picture.Routinen.Drawing.Work3D.Convert2MyOptimizeColorView(LeftBitmap, RightBitmap)
                Case View3DFaktor.Optimize3D : View = RenraRia.Picture.Routinen.Drawing.Work3D.Convert2OptimizeColorView(LeftBitmap, RightBitmap)
                Case View3DFaktor.HalfColor3D : View = RenraRia.Picture.Routinen.Drawing.Work3D.Convert2HalfColorView(LeftBitmap, RightBitmap)
                Case View3DFaktor.Color3D : View = RenraRia.Picture.Routinen.Drawing.Work3D.Convert2ColorView(LeftBitmap, RightBitmap)
                Case View3DFaktor.Gray3D : View = RenraRia.Picture.Routinen.Drawing.Work3D.Convert2GrayView(LeftBitmap, RightBitmap)
                Case View3DFaktor.Real3D : View = RenraRia.Picture.Routinen.Drawing.Work3D.Convert2RedBlueView(LeftBitmap, RightBitmap)
                Case View3DFaktor.Cross3D : View = RenraRia.Picture.Routinen.Drawing.Work3D.Convert2CrossView(LeftBitmap, RightBitmap)
                Case View3DFaktor.Parallel3D : View = RenraRia.Picture.Routinen.Drawing.Work3D.Convert2ParallelView(LeftBitmap, RightBitmap)
                Case View3DFaktor.SideBySide3D : View = RenraRia.Picture.Routinen.Drawing.Work3D.Convert2SideBySideView(LeftBitmap, RightBitmap)
                Case Else
                    Image3DView(LeftBitmap, RightBitmap)
                    Exit Sub
            End Select
        Catch ex As Exception
            ' As the viewer's anaglyphs: a view that cannot be made is told, the window stays.
            Dim e As Exception = If(TypeOf ex Is AggregateException AndAlso ex.InnerException IsNot Nothing, ex.InnerException, ex)
            ' A converter failure is reported with its inner exception when it arrives wrapped in
            ' an AggregateException, and the view stays as it was.
            RenraRia.MessageBox.Message.Show(String.Format(_Resources(8), e.Message), "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
            Exit Sub
        End Try
        ' A converter returning Nothing leaves the view unchanged.
        If View IsNot Nothing Then Image3DView(View)
    End Sub

    ''' <summary>
    ''' Wartecursor, auch aus einem anderen Thread.
    ''' </summary>
    Private Sub ThreadSaveUseWaitCursor(ByVal Value As Boolean)
        ' Called from another thread, it runs itself again on the form's thread through Invoke,
        ' which waits for that call to finish.
        If InvokeRequired Then
            Invoke(New Action(Of Boolean)(AddressOf ThreadSaveUseWaitCursor), Value)
            Return
        End If
        UseWaitCursor = Value
    End Sub

    ''' <summary>
    ''' Namen der Figuren in der 3D-Ansicht.
    ''' </summary>
    Private NotInheritable Class Captions
        ''' <summary>
        ''' cmbCropFormat_SelectionChangeCommitted compares figure names with the literal
        ''' "Fig_Crop", so CropEntry must keep that text to name the same figure.
        ''' </summary>
        Public NotInheritable Class Configuration
            Public Const CropEntry As String = "Fig_Crop"
        End Class
    End Class

    ''' <summary>
    ''' A selection index of -1 casts to View3DFaktor.None, which SetView3D ignores.
    ''' </summary>
    Private Sub CmbModus3D(sender As Object, e As EventArgs) Handles cmb3DView.SelectedIndexChanged

        SetView3D(CType(cmb3DView.SelectedIndex, View3DFaktor))

    End Sub

    ''' <summary>
    ''' Close runs OnFormClosing, which saves the settings, and then OnFormClosed, which releases
    ''' the pictures.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnClose.Click

        Me.Close()

    End Sub

#End Region

End Class
