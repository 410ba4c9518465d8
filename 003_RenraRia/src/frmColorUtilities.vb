' Shows the histogram of a WinForms bitmap or WPF BitmapSource in the imgHistogramm control, with
' checkboxes that choose which brightness, RGB and CMYK curves are drawn and numeric boxes that
' set the value range. Setting Source or BitmapSource stops any running measurement and starts the
' BackgroundWorker, which measures the image and hands a Histogram back through RunWorkerCompleted
' into _Histogramm. Every later change of size, channel selection or range redraws from that
' stored _Histogramm using the shared _Type flags and the min/max values. Moving the mouse over
' the histogram draws a vertical marker and writes the per-channel counts at that value into
' txtLabel. When an INI file is given, checkbox states and group collapse states are loaded at
' construction and written back on closing.
Imports System.Windows.Media.Imaging

Public Class frmColorUtilities

#Region "Constructors"

    Public Sub New()
        Me.InitializeComponent()
        ' Keeps the designer text of the label so MouseLeave can restore it after the mouse
        ' readout has replaced it.
        LabelText = txtLabel.Text
    End Sub

    Public Sub New(INI As INI.FileBase)
        Me.InitializeComponent()
        ' Each checkbox is registered before Load so that Load can restore their saved checked
        ' states.
        _WinINIT = New RenraRia.Initialization.InitClasses(Me, INI)
        _WinINIT.Add(chkBrightness)
        _WinINIT.Add(chkRed)
        _WinINIT.Add(chkGreen)
        _WinINIT.Add(chkBlue)
        _WinINIT.Add(chkCyan)
        _WinINIT.Add(chkMagenta)
        _WinINIT.Add(chkYellow)
        _WinINIT.Add(chkBlack)
        ' The collapse states are read with a default of False, so a missing key leaves each group
        ' expanded.
        If _WinINIT.PropertySection IsNot Nothing Then
            With _WinINIT.PropertySection
                grpBrightness.Collapsed = .KeyExt("grpBrightnessCollapsed", False)
                grpRGB.Collapsed = .KeyExt("grpRGBCollapsed", False)
                grpCMYK.Collapsed = .KeyExt("grpCMYKCollapsed", False)
            End With
        End If
        _WinINIT.Load()
        LabelText = txtLabel.Text
    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        ' Saves the registered checkbox states, then writes the three collapse flags into the same
        ' property section; both steps are skipped when the parameterless constructor was used.
        If _WinINIT IsNot Nothing Then _WinINIT.Save()
        If _WinINIT IsNot Nothing Then
            With _WinINIT.PropertySection
                .Key("grpBrightnessCollapsed") = grpBrightness.Collapsed
                .Key("grpRGBCollapsed") = grpRGB.Collapsed
                .Key("grpCMYKCollapsed") = grpCMYK.Collapsed
            End With
        End If
        MyBase.OnFormClosing(e)
    End Sub

#End Region

#Region "Objects"

    ''' <summary>
    ''' Label text captured at construction, restored when the mouse leaves the histogram.
    ''' </summary>
    Protected LabelText As String
    Protected _INI As INI.FileBase
    Protected _WinINIT As RenraRia.Initialization.InitClasses
    Protected _SourceBitmap As Bitmap
    Protected _DestBitmap As Bitmap
    Protected _SourceBitmapSource As BitmapSource
    Protected _DestBitmapSource As BitmapSource
    Protected _Histogramm As RenraRia.Picture.Histogram
    ''' <summary>
    ''' Starts with every curve except Black selected; Check_CheckedChanged replaces it with the
    ''' flags built from the checkboxes.
    ''' </summary>
    Protected _Type As RenraRia.Picture.Histogram.HistogrammType = RenraRia.Picture.Histogram.HistogrammType.Brightness Or RenraRia.Picture.Histogram.HistogrammType.Red Or RenraRia.Picture.Histogram.HistogrammType.Green Or RenraRia.Picture.Histogram.HistogrammType.Blue Or RenraRia.Picture.Histogram.HistogrammType.Cyan Or RenraRia.Picture.Histogram.HistogrammType.Magenta Or RenraRia.Picture.Histogram.HistogrammType.Yellow

    Protected WithEvents _BackgroundWorker As System.ComponentModel.BackgroundWorker
    Protected SyncWorker As New Object
    ''' <summary>
    ''' Set to make a running measurement stop; read by MeasureBitmap through the StopAction
    ''' callback.
    ''' </summary>
    Protected _StopAction As Boolean = False
    ''' <summary>
    ''' Guard that makes the checkbox handlers return early while code, not the user, is changing
    ''' checkbox states.
    ''' </summary>
    Private _Intern As Boolean = False

    ''' <summary>
    ''' Translucent white (alpha 64) used for the two lines flanking the black mouse marker.
    ''' </summary>
    Private oColor As New Pen(Color.FromArgb(64, Color.White))

    ''' <summary>
    ''' X of the marker line in histogram client coordinates; -1 means no marker is drawn.
    ''' </summary>
    Private LastX As Integer

#End Region

#Region "Public Properties"

    Public Property Source() As Bitmap
        Get
            Return _SourceBitmap
        End Get
        Set(ByVal Value As Bitmap)
            ' Clearing the other input makes this bitmap the current one for the completion check.
            _SourceBitmapSource = Nothing
            _SourceBitmap = Value
            If Me._BackgroundWorker Is Nothing Then
                Me._BackgroundWorker = New System.ComponentModel.BackgroundWorker
            End If
            Try
                ' A worker can run only one job at a time, so the current job is told to stop and
                ' messages are pumped until it reports not busy before a new one starts.
                If Me._BackgroundWorker.IsBusy Then
                    Me._StopAction = True
                    While Me._BackgroundWorker.IsBusy
                        Application.DoEvents()
                    End While
                End If
            Catch
                Debugger.Break()
            End Try
            Me._StopAction = False
            Try
                ' The bitmap is passed as the worker argument; DoWork tells it apart from a
                ' BitmapSource by type.
                Me._BackgroundWorker.RunWorkerAsync(Value)
            Catch
                Debugger.Break()
            End Try
        End Set
    End Property

    Public Property BitmapSource() As BitmapSource
        Get
            Return _SourceBitmapSource
        End Get
        Set(ByVal Value As BitmapSource)
            ' A Nothing value leaves both the current input and the displayed histogram untouched.
            If Value Is Nothing = True Then Return
            _SourceBitmapSource = Value
            ' Clearing _SourceBitmap means RunWorkerCompleted compares the result against Nothing
            ' for this input.
            _SourceBitmap = Nothing
            If Me._BackgroundWorker Is Nothing Then
                Me._BackgroundWorker = New System.ComponentModel.BackgroundWorker
            End If
            Try
                If Me._BackgroundWorker.IsBusy Then
                    Me._StopAction = True
                    While Me._BackgroundWorker.IsBusy
                        Application.DoEvents()
                    End While
                End If
            Catch
                Debugger.Break()
            End Try
            Me._StopAction = False
            If Value Is Nothing = True Then Return
            Try
                Me._BackgroundWorker.RunWorkerAsync(Value)
            Catch
                Debugger.Break()
            End Try
        End Set
    End Property

#End Region

#Region "Background Worker"

    ''' <summary>
    ''' Callback handed to MeasureBitmap so the measurement can poll whether it should abort.
    ''' </summary>
    Private Function StopAction() As Boolean
        Return _StopAction
    End Function

    Private Sub _BackgroundWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles _BackgroundWorker.DoWork
        ' Runs the measurement through Me.Invoke on the form's thread, so the control sizes and
        ' numeric values read below are accessed there.
        Me.Invoke(New Action(Of Object, System.ComponentModel.DoWorkEventArgs)(AddressOf _BackgroundWorker_DoWork_Thread), sender, e)
    End Sub

    Private Sub _BackgroundWorker_DoWork_Thread(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        If e.Argument Is Nothing Then Return
        If e.Argument Is Nothing Then Exit Sub
        ' The argument is either a Bitmap (from Source) or a BitmapSource (from BitmapSource);
        ' both branches build the same histogram with the current type and range.
        If TypeOf e.Argument Is Bitmap Then
            Dim Bitmap As Bitmap = CType(e.Argument, Bitmap)
            Dim Histo As New RenraRia.Picture.Histogram
            Try
                ' MeasureBitmap returning False, such as after an abort, marks the run cancelled.
                If Histo.MeasureBitmap(Bitmap, AddressOf StopAction) = True Then
                    With imgHistogramm.ClientRectangle
                        Histo.CreateBitmap(.Width, .Height, Color.FromArgb(78, 78, 78), _Type, numMinValue.Value, numMaxValue.Value)
                    End With
                Else
                    e.Cancel = True
                End If
            Catch ex As Exception
                e.Cancel = True
            End Try
            ' The Histogram is returned even when the run was cancelled; RunWorkerCompleted reads
            ' it only when not cancelled.
            e.Result = Histo
        Else
            Dim Bitmap As BitmapSource = CType(e.Argument, BitmapSource)
            Dim Histo As New RenraRia.Picture.Histogram
            Try
                If Histo.MeasureBitmap(Bitmap, AddressOf StopAction) = True Then
                    With imgHistogramm.ClientRectangle
                        Histo.CreateBitmap(.Width, .Height, Color.FromArgb(78, 78, 78), _Type, numMinValue.Value, numMaxValue.Value)
                    End With
                Else
                    e.Cancel = True
                End If
            Catch ex As Exception
                e.Cancel = True
            End Try
            e.Result = Histo
        End If
    End Sub

    Private Sub _BackgroundWorker_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles _BackgroundWorker.RunWorkerCompleted
        If e.Cancelled Then
            ' A cancelled or failed measurement clears the displayed histogram.
            imgHistogramm.BackgroundImage = Nothing
            Try
            Catch ex As Exception
            End Try
        Else
            Try
                Dim Histo As RenraRia.Picture.Histogram = CType(e.Result, RenraRia.Picture.Histogram)
                ' Stored even when it is not displayed, so later redraws and the mouse readout use
                ' this result.
                _Histogramm = CType(e.Result, RenraRia.Picture.Histogram)
                ' The image is shown only when the result's Bitmap refers to the current
                ' _SourceBitmap, so a result for input that has since been replaced is not shown.
                If Histo.Bitmap Is _SourceBitmap Then
                    imgHistogramm.BackgroundImage = Histo.HistogramImage
                End If
                Histo = Nothing
            Catch
            End Try
        End If
    End Sub
#End Region

    Private Sub imgHistogramm_ClientSizeChanged(sender As Object, e As EventArgs) Handles imgHistogramm.ClientSizeChanged

    End Sub

    ''' <summary>
    ''' Redraws at the new client size from the stored data without measuring the image again.
    ''' </summary>
    Private Sub imgHistogramm_SizeChanged(sender As Object, e As EventArgs) Handles imgHistogramm.SizeChanged
        If _Histogramm IsNot Nothing Then
            With imgHistogramm.ClientRectangle
                imgHistogramm.BackgroundImage = _Histogramm.CreateBitmap(.Width, .Height, Color.FromArgb(78, 78, 78), _Type, numMinValue.Value, numMaxValue.Value)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the type flags from all eight checkboxes, updates the two group checkboxes to
    ''' checked, unchecked or indeterminate, and redraws.
    ''' </summary>
    Private Sub Check_CheckedChanged(sender As Object, e As EventArgs) Handles chkBrightness.CheckedChanged, chkRed.CheckedChanged, chkGreen.CheckedChanged, chkBlue.CheckedChanged, chkCyan.CheckedChanged, chkMagenta.CheckedChanged, chkYellow.CheckedChanged, chkBlack.CheckedChanged
        Dim NewType As RenraRia.Picture.Histogram.HistogrammType
        If _Intern = True Then Return
        If chkBrightness.Checked Then NewType = NewType Or RenraRia.Picture.Histogram.HistogrammType.Brightness
        If chkRed.Checked Then NewType = NewType Or RenraRia.Picture.Histogram.HistogrammType.Red
        If chkGreen.Checked Then NewType = NewType Or RenraRia.Picture.Histogram.HistogrammType.Green
        If chkBlue.Checked Then NewType = NewType Or RenraRia.Picture.Histogram.HistogrammType.Blue
        ' _Intern is set while the group checkbox changes so its own handler does not push the
        ' state back onto the channel checkboxes; for example, Red and Blue checked with Green
        ' unchecked makes the RGB group indeterminate.
        _Intern = True
        If chkRed.Checked AndAlso chkGreen.Checked AndAlso chkBlue.Checked Then
            chkgrpRGB.CheckState = CheckState.Checked
        ElseIf Not chkRed.Checked AndAlso Not chkGreen.Checked AndAlso Not chkBlue.Checked Then
            chkgrpRGB.Checked = False
        Else
            chkgrpRGB.CheckState = CheckState.Indeterminate
        End If
        _Intern = False
        If chkCyan.Checked Then NewType = NewType Or RenraRia.Picture.Histogram.HistogrammType.Cyan
        If chkMagenta.Checked Then NewType = NewType Or RenraRia.Picture.Histogram.HistogrammType.Magenta
        If chkYellow.Checked Then NewType = NewType Or RenraRia.Picture.Histogram.HistogrammType.Yellow
        If chkBlack.Checked Then NewType = NewType Or RenraRia.Picture.Histogram.HistogrammType.Black
        _Intern = True
        If chkCyan.Checked AndAlso chkMagenta.Checked AndAlso chkYellow.Checked AndAlso chkBlack.Checked Then
            chkgrpCMYK.CheckState = CheckState.Checked
        ElseIf Not chkCyan.Checked AndAlso Not chkMagenta.Checked AndAlso Not chkYellow.Checked AndAlso Not chkBlack.Checked Then
            chkgrpCMYK.Checked = False
        Else
            chkgrpCMYK.CheckState = CheckState.Indeterminate
        End If
        _Intern = False
        ' Unlike the initial value, the rebuilt flags include Black only when its checkbox is
        ' checked.
        _Type = NewType
        If _Histogramm IsNot Nothing Then
            With imgHistogramm.ClientRectangle
                imgHistogramm.BackgroundImage = _Histogramm.CreateBitmap(.Width, .Height, Color.FromArgb(78, 78, 78), _Type, numMinValue.Value, numMaxValue.Value)
            End With
        End If
    End Sub

    Private Sub chkgrpRGB_CheckedChanged(sender As Object, e As EventArgs) Handles chkgrpRGB.CheckedChanged
        If _Intern = True Then Return
        ' Setting the three channel checkboxes under _Intern makes Check_CheckedChanged return at
        ' once for each, so the flags are updated here directly.
        _Intern = True
        Dim Check As CheckBox = sender
        chkRed.Checked = Check.Checked
        chkGreen.Checked = Check.Checked
        chkBlue.Checked = Check.Checked
        If Check.Checked = True Then
            _Type = _Type Or RenraRia.Picture.Histogram.HistogrammType.Red Or RenraRia.Picture.Histogram.HistogrammType.Green Or RenraRia.Picture.Histogram.HistogrammType.Blue
        Else
            ' And Not clears only the RGB bits and keeps brightness and CMYK bits; for example,
            ' Brightness, Red and Cyan become Brightness and Cyan.
            _Type = _Type And Not (RenraRia.Picture.Histogram.HistogrammType.Red Or RenraRia.Picture.Histogram.HistogrammType.Green Or RenraRia.Picture.Histogram.HistogrammType.Blue)
        End If
        Check = Nothing
        If _Histogramm IsNot Nothing Then
            With imgHistogramm.ClientRectangle
                imgHistogramm.BackgroundImage = _Histogramm.CreateBitmap(.Width, .Height, Color.FromArgb(78, 78, 78), _Type, numMinValue.Value, numMaxValue.Value)
            End With
        End If
        _Intern = False
    End Sub

    Private Sub chkgrpCMYK_CheckedChanged(sender As Object, e As EventArgs) Handles chkgrpCMYK.CheckedChanged
        If _Intern = True Then Return
        ' Same pattern as the RGB group: child checkboxes change under the guard and the four CMYK
        ' bits are set or cleared directly.
        _Intern = True
        Dim Check As CheckBox = sender
        chkCyan.Checked = Check.Checked
        chkMagenta.Checked = Check.Checked
        chkYellow.Checked = Check.Checked
        chkBlack.Checked = Check.Checked
        If Check.Checked = True Then
            _Type = _Type Or RenraRia.Picture.Histogram.HistogrammType.Cyan Or RenraRia.Picture.Histogram.HistogrammType.Magenta Or RenraRia.Picture.Histogram.HistogrammType.Yellow Or RenraRia.Picture.Histogram.HistogrammType.Black
        Else
            _Type = _Type And Not (RenraRia.Picture.Histogram.HistogrammType.Cyan Or RenraRia.Picture.Histogram.HistogrammType.Magenta Or RenraRia.Picture.Histogram.HistogrammType.Yellow Or RenraRia.Picture.Histogram.HistogrammType.Black)
        End If
        Check = Nothing
        If _Histogramm IsNot Nothing Then
            With imgHistogramm.ClientRectangle
                imgHistogramm.BackgroundImage = _Histogramm.CreateBitmap(.Width, .Height, Color.FromArgb(78, 78, 78), _Type, numMinValue.Value, numMaxValue.Value)
            End With
        End If
        _Intern = False
    End Sub

    Private Sub numMinValue_ValueChanged(sender As Object, e As EventArgs) Handles numMinValue.ValueChanged
        ' Keeps the maximum at least one above the minimum; for example, a minimum of 10 raises
        ' the maximum's lower bound to 11.
        numMaxValue.Minimum = numMinValue.Value + 1
        If _Histogramm IsNot Nothing Then
            With imgHistogramm.ClientRectangle
                imgHistogramm.BackgroundImage = _Histogramm.CreateBitmap(.Width, .Height, Color.FromArgb(78, 78, 78), _Type, numMinValue.Value, numMaxValue.Value)
            End With
        End If
    End Sub

    Private Sub numMaxValue_ValueChanged(sender As Object, e As EventArgs) Handles numMaxValue.ValueChanged
        ' Mirror rule: a maximum of 200 caps the minimum at 199, so the range never has zero
        ' width.
        numMinValue.Maximum = numMaxValue.Value - 1
        If _Histogramm IsNot Nothing Then
            With imgHistogramm.ClientRectangle
                imgHistogramm.BackgroundImage = _Histogramm.CreateBitmap(.Width, .Height, Color.FromArgb(78, 78, 78), _Type, numMinValue.Value, numMaxValue.Value)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Draws a 3 pixel wide marker at LastX: a black centre line between two translucent white
    ''' lines, over the full client height.
    ''' </summary>
    Private Sub imgHistogramm_Paint(sender As Object, e As PaintEventArgs) Handles imgHistogramm.Paint
        If LastX = -1 Then Return
        e.Graphics.DrawLine(oColor, LastX - 1, imgHistogramm.ClientRectangle.Y, LastX - 1, imgHistogramm.ClientRectangle.Bottom)
        e.Graphics.DrawLine(Pens.Black, LastX, imgHistogramm.ClientRectangle.Y, LastX, imgHistogramm.ClientRectangle.Bottom)
        e.Graphics.DrawLine(oColor, LastX + 1, imgHistogramm.ClientRectangle.Y, LastX + 1, imgHistogramm.ClientRectangle.Bottom)
    End Sub

    ''' <summary>
    ''' Maps a client X to a histogram value over the min..max range, capped at 255. With width 256,
    ''' min 0 and max 255, X = 128 gives 128 / 256 * 255 = 127.5, which CInt rounds to even, 128.
    ''' </summary>
    Private Function ConvertPosition(ByVal X As Integer) As Integer
        Return CInt(Math.Min(X / CDbl(imgHistogramm.ClientRectangle.Width) * CDbl(numMaxValue.Value - numMinValue.Value) + CDbl(numMinValue.Value), 255))
    End Function

    Private Sub imgHistogramm_MouseMove(sender As Object, e As MouseEventArgs) Handles imgHistogramm.MouseMove
        If _Histogramm Is Nothing Then Return
        If e.X = LastX Then Return
        ' Invalidates the 3 pixel strip of the old marker and of the new one, then Update repaints
        ' both at once so the old marker is erased.
        imgHistogramm.Invalidate(New Rectangle(LastX - 1, imgHistogramm.ClientRectangle.Y, 3, imgHistogramm.ClientRectangle.Height))
        LastX = e.X
        imgHistogramm.Invalidate(New Rectangle(LastX - 1, imgHistogramm.ClientRectangle.Y, 3, imgHistogramm.ClientRectangle.Height))
        imgHistogramm.Update()

        Dim Pos As Integer = ConvertPosition(e.X)
        Dim Text As New System.Text.StringBuilder

        ' Each selected channel with data appends a prefix of a letter or sign and a space
        ' followed by its count, with no separator between entries.
        If (_Type And RenraRia.Picture.Histogram.HistogrammType.Brightness) <> 0 Then Text.Append("ö " & _Histogramm.Brightness(Pos))
        If (_Type And RenraRia.Picture.Histogram.HistogrammType.Red) <> 0 AndAlso _Histogramm.Red IsNot Nothing Then Text.Append("r " & _Histogramm.Red(Pos))
        If (_Type And RenraRia.Picture.Histogram.HistogrammType.Green) <> 0 AndAlso _Histogramm.Green IsNot Nothing Then Text.Append("g " & _Histogramm.Green(Pos))
        If (_Type And RenraRia.Picture.Histogram.HistogrammType.Blue) <> 0 AndAlso _Histogramm.Blue IsNot Nothing Then Text.Append("b " & _Histogramm.Blue(Pos))
        If (_Type And RenraRia.Picture.Histogram.HistogrammType.Cyan) <> 0 AndAlso _Histogramm.Cyan IsNot Nothing Then Text.Append("c " & _Histogramm.Cyan(Pos))
        If (_Type And RenraRia.Picture.Histogram.HistogrammType.Magenta) <> 0 AndAlso _Histogramm.Magenta IsNot Nothing Then Text.Append("? " & _Histogramm.Magenta(Pos))
        If (_Type And RenraRia.Picture.Histogram.HistogrammType.Yellow) <> 0 AndAlso _Histogramm.Yellow IsNot Nothing Then Text.Append("y " & _Histogramm.Yellow(Pos))
        If (_Type And RenraRia.Picture.Histogram.HistogrammType.Black) <> 0 AndAlso _Histogramm.Black IsNot Nothing Then Text.Append("k " & _Histogramm.Black(Pos))
        ' Drops the first two characters of the text, the first entry's prefix; for example, Pos
        ' 128 with text "r 12g 7" shows "128: 12g 7", and an empty text shows "128: ".
        txtLabel.Text = Pos.ToString & ": " & Text.ToString(Math.Min(Text.Length, 2), Math.Max(Text.Length - 2, 0))
        txtLabel.Update()
    End Sub

    Private Sub imgHistogramm_MouseEnter(sender As Object, e As EventArgs) Handles imgHistogramm.MouseEnter

    End Sub

    Private Sub imgHistogramm_MouseLeave(sender As Object, e As EventArgs) Handles imgHistogramm.MouseLeave
        ' Restores the original label text and erases the marker strip; LastX = -1 then makes
        ' Paint skip the marker.
        txtLabel.Text = LabelText
        imgHistogramm.Invalidate(New Rectangle(LastX - 1, imgHistogramm.ClientRectangle.Y, 3, imgHistogramm.ClientRectangle.Height))
        LastX = -1
        imgHistogramm.Update()
    End Sub

    Private Sub grpRGB_AfterCollapse(sender As Object, e As EventArgs) Handles grpRGB.AfterCollapse
        ' Enables the group's checkbox once the group has collapsed.
        chkgrpRGB.Enabled = True
    End Sub

    Private Sub grpCMYK_AfterCollapse(sender As Object, e As EventArgs) Handles grpCMYK.AfterCollapse
        chkgrpCMYK.Enabled = True
    End Sub
End Class
