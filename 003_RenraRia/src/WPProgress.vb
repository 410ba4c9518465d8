''' <summary>
''' Draws a user-painted progress bar in one of two modes. In the plain modes it fills the ordinary
''' Value/Maximum ratio with a flat, Vista-style or Windows 8-style brush whose colour follows the
''' current Action. In FileTransport mode the caller drives it with FileProgressStart,
''' FileProgressIncrementValue and then FileProgressEnd, Wait, Error or Continue; the increments
''' fill a per-pixel-column history of transfer speeds, which is drawn as a graph under a grid when
''' the control is taller than 40 pixels. Changing Action rebuilds the brushes through the ViewType
''' setter, and state changes and percent updates are raised as events on the UI thread with Invoke
''' once a handle exists.
''' </summary>
Public Class WPProgress
	Inherits ProgressBar

	Public Event FilePercentChange(sender As WPProgress, Percent As Double)
	Public Event FileSpeedChange(sender As WPProgress, e As SpeedValueEventArgs)
	Public Event ActionChanged(sender As WPProgress, NewAction As WPProgress.ProgressAction)


	''' <summary>
	''' Shared by every instance, so StopBarBrush never disposes these or the other default brushes.
	''' </summary>
	Public Shared DefaultRunBrush As Brush = New SolidBrush(Color.FromArgb(6, 176, 37))
	Public Shared DefaultWaitBrush As Brush = New SolidBrush(Color.FromArgb(176, 152, 0))
	Public Shared DefaultErrorBrush As Brush = Brushes.Red

	Public Shared DefaultFileRunBrush As Brush = New SolidBrush(Color.FromArgb(167, 229, 145))
	Public Shared DefaultFileWaitBrush As Brush = New SolidBrush(Color.FromArgb(241, 233, 151))
	Public Shared DefaultFileErrorBrush As Brush = Brushes.LightSalmon

	Public Enum ProgressType
		Auto
		Vista
		Windows8
		Flat
		FileTransport
	End Enum
	Public Enum ProgressAction
		Run
		Wait
		[Error]
		[Stop]
	End Enum

	Protected _ViewType As ProgressType = ProgressType.Auto
	''' <summary>
	''' Brush for the main fill; in FileTransport mode it is the light background fill of a tall
	''' bar.
	''' </summary>
	Protected _BarBrush As Brush = DefaultRunBrush
	''' <summary>
	''' Only set in FileTransport mode: the strong colour used for the speed graph columns and for
	''' the fill of a bar 40 pixels high or less.
	''' </summary>
	Protected _FileBrush As Brush
	Protected _Action As ProgressAction = ProgressAction.Run
	''' <summary>
	''' While True, the ViewType setter skips its equality check, so assigning the current type
	''' still rebuilds the brushes for a new Action.
	''' </summary>
	Protected _Intern As Boolean = False

	''' <summary>
	''' Run, Wait and Error rebuild the brushes in the current style; Stop keeps the existing
	''' brushes and only records the state.
	''' </summary>
	Public Property Action As ProgressAction
		Get
			Return _Action
		End Get
		Set(value As ProgressAction)
			If value = _Action Then Return
			Try
				_Intern = True
				Select Case value
					Case ProgressAction.Run,
							ProgressAction.Wait,
							ProgressAction.Error
						_Action = value
						ViewType = _ViewType
					Case ProgressAction.Stop
						_Action = value
					Case Else
						Return
				End Select

			Finally
				_Intern = False
			End Try

			' Stop raises ActionChanged directly on the calling thread; the other states are
			' marshalled to the UI thread once the handle exists.
			If Me.IsHandleCreated = False OrElse value = ProgressAction.Stop Then
				setaction(value)
			Else
				Invoke(New System.Action(Of ProgressAction)(AddressOf setaction), value)
			End If
		End Set
	End Property
	Public Property ColorRun As Color = Color.Green
	Public Property ColorWait As Color = Color.Yellow
	Public Property ColorError As Color = Color.Red

	Protected Shared GridPen As Pen = New Pen(Color.FromArgb(25, Color.Black))

	''' <summary>
	''' Release the resources of a brush (e. g. BarBrush, FileBarBrush)
	''' </summary>
	Protected Sub StopBarBrush(TargetBrush As Brush)
		If TargetBrush Is Nothing Then Return

		Select Case True
			'These brushes are a property of WPProgress and can only Disposed, if they are not the default brushes
			Case TargetBrush Is DefaultRunBrush,
				TargetBrush Is DefaultErrorBrush,
				TargetBrush Is DefaultWaitBrush,
				TargetBrush Is DefaultFileRunBrush,
				TargetBrush Is DefaultFileWaitBrush,
				TargetBrush Is DefaultFileErrorBrush
			Case Else
				Try
					TargetBrush.Dispose()
				Catch
				End Try
		End Select
	End Sub

	''' <summary>
	''' Setting a type releases the old non-default brushes and creates new ones for the current
	''' Action, then repaints at once through Invalidate and Update.
	''' </summary>
	Public Property ViewType As ProgressType
		Get
			Return _ViewType
		End Get
		Set(value As ProgressType)
			If _Intern Then GoTo skip
			If value = _ViewType Then Return
skip:
			' Auto stays stored as Auto, so each rebuild reads the skin style again; any skin
			' style other than Windows 8 falls back to Vista.
			Select Case value
				Case ProgressType.Auto
					Select Case RenraRia.Skin.Skin.SkinStyle
						Case RenraRia.Skin.Skin.SkinStyleMember.Vista
							GoTo SwitchTypeVista
						Case RenraRia.Skin.Skin.SkinStyleMember.Windows8
							GoTo SwitchTypeWin8
					End Select
					GoTo SwitchTypeVista
				Case ProgressType.Flat
					StopBarBrush(_BarBrush)
					Select Case _Action
						Case ProgressAction.Run
							' A colour left at its default maps to the shared default brush, so no
							' new brush has to be created and later disposed.
							If ColorRun = Color.Green Then
								_BarBrush = DefaultRunBrush
							Else
								_BarBrush = New SolidBrush(ColorRun)
							End If
						Case ProgressAction.Wait
							If ColorWait = Color.Yellow Then
								_BarBrush = DefaultWaitBrush
							Else
								_BarBrush = New SolidBrush(ColorWait)
							End If
						Case ProgressAction.Error
							If ColorError = Color.Red Then
								_BarBrush = DefaultErrorBrush
							Else
								_BarBrush = New SolidBrush(ColorError)
							End If
					End Select
				Case ProgressType.Vista
SwitchTypeVista:
					StopBarBrush(_BarBrush)
					Select Case _Action
						Case ProgressAction.Run
							' The helper builds a brush from a 16-pixel-wide tile that is as tall
							' as the client area.
							_BarBrush = RenraRia.Dialog.Routinen.Graphics.GetVistaBarBrush(New Size(16, ClientRectangle.Height), RenraRia.Dialog.Routinen.Graphics.BarType.UserDefined, ColorRun, RotateFlipType.RotateNoneFlipNone)
						Case ProgressAction.Wait
							_BarBrush = RenraRia.Dialog.Routinen.Graphics.GetVistaBarBrush(New Size(16, ClientRectangle.Height), RenraRia.Dialog.Routinen.Graphics.BarType.UserDefined, ColorWait, RotateFlipType.RotateNoneFlipNone)
						Case ProgressAction.Error
							_BarBrush = RenraRia.Dialog.Routinen.Graphics.GetVistaBarBrush(New Size(16, ClientRectangle.Height), RenraRia.Dialog.Routinen.Graphics.BarType.UserDefined, ColorError, RotateFlipType.RotateNoneFlipNone)
					End Select
				Case ProgressType.Windows8
SwitchTypeWin8:
					StopBarBrush(_BarBrush)
					Select Case _Action
						Case ProgressAction.Run
							_BarBrush = RenraRia.Dialog.Routinen.Graphics.GetWin8BarBrush(New Size(16, ClientRectangle.Height), RenraRia.Dialog.Routinen.Graphics.BarType.UserDefined, ColorRun, RotateFlipType.RotateNoneFlipNone)
						Case ProgressAction.Wait
							_BarBrush = RenraRia.Dialog.Routinen.Graphics.GetWin8BarBrush(New Size(16, ClientRectangle.Height), RenraRia.Dialog.Routinen.Graphics.BarType.UserDefined, ColorWait, RotateFlipType.RotateNoneFlipNone)
						Case ProgressAction.Error
							_BarBrush = RenraRia.Dialog.Routinen.Graphics.GetWin8BarBrush(New Size(16, ClientRectangle.Height), RenraRia.Dialog.Routinen.Graphics.BarType.UserDefined, ColorError, RotateFlipType.RotateNoneFlipNone)
					End Select
				Case ProgressType.FileTransport
					StopBarBrush(_BarBrush)
					StopBarBrush(_FileBrush)
					Select Case _Action
						Case ProgressAction.Run
							' For a custom colour the background fill doubles its HSL brightness,
							' e.g. brightness 0.3 becomes 0.6, while the graph keeps the colour
							' itself.
							If ColorRun = Color.Green Then
								_BarBrush = DefaultFileRunBrush
								_FileBrush = DefaultRunBrush
							Else
								Dim hbri As Single = ColorRun.GetBrightness
								_BarBrush = New SolidBrush(RenraRia.ColorUtilities.RGBHSL.SetBrightness(ColorRun, hbri * 2))
								_FileBrush = New SolidBrush(ColorRun)
							End If
						Case ProgressAction.Wait
							If ColorWait = Color.Yellow Then
								_BarBrush = DefaultFileWaitBrush
								_FileBrush = DefaultWaitBrush
							Else
								Dim hbri As Single = ColorWait.GetBrightness
								_BarBrush = New SolidBrush(RenraRia.ColorUtilities.RGBHSL.SetBrightness(ColorWait, hbri * 2))
								_FileBrush = New SolidBrush(ColorWait)
							End If
						Case ProgressAction.Error
							If ColorError = Color.Red Then
								_BarBrush = DefaultFileErrorBrush
								_FileBrush = DefaultErrorBrush
							Else
								Dim hbri As Single = ColorError.GetBrightness
								_BarBrush = New SolidBrush(RenraRia.ColorUtilities.RGBHSL.SetBrightness(ColorError, hbri * 2))
								_FileBrush = New SolidBrush(ColorError)
							End If
					End Select

				Case Else : Return
			End Select
			_ViewType = value
			Invalidate()
			Update()
		End Set
	End Property

	Public Property DrawSpeed As Boolean = False
	Public Property DrawPercent As Boolean = False
	Public Property DrawValue As Boolean = False

	''' <summary>
	''' UserPaint sends all drawing through OnPaint and OnPaintBackground instead of the native
	''' progress bar.
	''' </summary>
	Public Sub New()
		SetStyle(ControlStyles.UserPaint, True)
		SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
	End Sub

	''' <summary>
	''' _ProgressTime counts running time only, because Wait and Error stop it; _MaxSize and
	''' _CurrentValue are the total and transferred byte counts.
	''' </summary>
	Protected _ProgressTime As Stopwatch, _MaxSize, _CurrentValue As Long
	''' <summary>
	''' _FileHistorySpeed holds one bytes-per-second value per pixel column, with -1 for a column
	''' not yet filled; _FileHistoryCurrentIndexStack adds up the milliseconds spent on the open
	''' column; _FileHistoryWidth is the number of bytes each column covers.
	''' </summary>
	Protected _FileHistorySpeed() As Long, _FileHistoryCurrentIndexStack, _FileHistoryWidth As Long
	''' <summary>
	''' Elapsed milliseconds at the previous increment, used to get the time between increments.
	''' </summary>
	Protected _FileProgressTileTime As Long
	''' <summary>
	''' First column whose speed has not yet been written.
	''' </summary>
	Protected _FileLastIndex As Integer
	Protected _FilePercent As Double
	''' <summary>
	''' Speed of the latest increment in bytes per millisecond.
	''' </summary>
	Protected _FileCurrentSpeedValue As Long
	''' <summary>
	''' Start time mesuring, which means progress is in Run state
	''' </summary>
	Public Overridable Sub FileProgressStart(TotalSize As Long)
		_ProgressTime = New Stopwatch
		_ProgressTime.Start()
		_FileProgressTileTime = 0
		_FileLastIndex = 0
		_CurrentValue = 0
		_MaxSize = TotalSize

		_FilePercent = 0
		_Action = ProgressAction.Run
		ViewType = ProgressType.FileTransport

		ReDim _FileHistorySpeed(ClientRectangle.Width - 1)
		For Index As Integer = 0 To _FileHistorySpeed.GetUpperBound(0)
			_FileHistorySpeed(Index) = -1
		Next
		' Bytes per column, e.g. 10,000,000 bytes over a 200-pixel client gives 50,000 bytes per
		' column.
		_FileHistoryWidth = TotalSize \ ClientRectangle.Width
		If IsHandleCreated Then
			Invoke(New System.Action(Of ProgressAction)(AddressOf setaction), ProgressAction.Run)
		Else
			setaction(ProgressAction.Run)
		End If
	End Sub
    ''' <summary>
    ''' For thread-save changing action
    ''' </summary>
    Protected Sub setaction(NewAction As ProgressAction)
        RaiseEvent ActionChanged(Me, NewAction)
    End Sub
    ''' <summary>
    ''' Needs the stopwatch from FileProgressStart. After Stop, further increments are ignored and
    ''' the speed text is no longer drawn.
    ''' </summary>
    Public Overridable Sub FileProgressEnd()
        Action = ProgressAction.Stop
        _ProgressTime.Stop()

		Invalidate()
		Update()
	End Sub
	''' <summary>
	''' Stopping the clock keeps paused time out of the speed figures; FileProgressContinue starts
	''' it again.
	''' </summary>
	Public Overridable Sub FileProgressWait()
		_ProgressTime.Stop()
		Action = ProgressAction.Wait
	End Sub
    Public Overridable Sub FileProgressError()
        _ProgressTime.Stop()
        Action = ProgressAction.Error
    End Sub
    Public Overridable Sub FileProgressContinue()
        _ProgressTime.Start()
        Action = ProgressAction.Run
    End Sub
    ''' <summary>
    ''' Can be called from any thread: with a handle the work runs on the UI thread and any
    ''' exception from it is swallowed.
    ''' </summary>
    Public Sub FileProgressIncrementValue(Value As Long)
		If _Action = ProgressAction.Stop Then Return

        If IsHandleCreated Then
            Try
                Invoke(__FileProgressIncrementValue, Value)
            Catch ex As Exception
			End Try
		Else
            ' Reached without a handle, but the method called here returns at once in that case,
            ' so such increments are dropped.
            _FileProgressIncrementValue(Value)
        End If
    End Sub
    ''' <summary>
    ''' Adds the bytes, updates the percentage and writes the speed history for every column the
    ''' position has passed, then raises FilePercentChange and repaints.
    ''' </summary>
    Public Overridable Sub _FileProgressIncrementValue(Value As Long)
        If Not Value > 0 Then Return
		If Not IsHandleCreated Then
			Return
		End If
		_CurrentValue += Value
		' A negative total becomes 1; the value is then clamped so the percentage never exceeds
		' 100.
		If _MaxSize < 0 Then _MaxSize = 1
		If _CurrentValue > _MaxSize Then _CurrentValue = _MaxSize

		_FilePercent = _CurrentValue / _MaxSize * 100
		'Mesure current speed:
        Dim SpeedIndex As Integer = Math.Min(CInt(_CurrentValue \ _FileHistoryWidth), _FileHistorySpeed.GetUpperBound(0))
        Dim CurrentTime As Long = _ProgressTime.ElapsedMilliseconds
        Dim TimeDif As Long = CurrentTime - _FileProgressTileTime
        If TimeDif > 0 Then
            _FileCurrentSpeedValue = Value \ TimeDif
        Else
            ' Two increments in the same millisecond count as the highest possible speed.
            _FileCurrentSpeedValue = Long.MaxValue
        End If
        ' Crossing into a new column: the time of this increment is split between the finished
        ' columns and the new one, e.g. 20,000 bytes in 100 ms moving from 40,000 to 60,000 gives
        ' 200 bytes per ms; the 10,000 bytes inside column 1 take 50 ms, so 50 ms are added to
        ' column 0's time.
        If SpeedIndex > _FileLastIndex Then
            Dim HistoryWidther As Long = (_CurrentValue Mod _FileHistoryWidth)
            Dim HistoryTime As Long
            Try
                HistoryTime = HistoryWidther \ _FileCurrentSpeedValue
            Catch ex As DivideByZeroException
                HistoryTime = Long.MaxValue
            End Try

            Try
                _FileHistoryCurrentIndexStack += Math.Max(TimeDif - HistoryTime, 0)
            Catch ex As OverflowException
                _FileHistoryCurrentIndexStack = Long.MaxValue
            End Try
            Dim IndexStackDif As Integer = SpeedIndex - _FileLastIndex
            Dim HistoryWidthValue As Long
            Try
                ' Bytes of the finished columns times 1000 divided by their milliseconds gives
                ' bytes per second, e.g. 50,000 * 1 * 1000 \ 450 ms = 111,111, which is written to
                ' each column passed.
                HistoryWidthValue = _FileHistoryWidth * IndexStackDif * 1000 \ _FileHistoryCurrentIndexStack
            Catch ex As DivideByZeroException
                HistoryWidthValue = Long.MaxValue
            End Try
            For i As Integer = _FileLastIndex To SpeedIndex - 1
                _FileHistorySpeed(i) = HistoryWidthValue
            Next
            _FileLastIndex = SpeedIndex
            ' The open column starts with the time already spent on its own bytes.
            _FileHistoryCurrentIndexStack = HistoryTime
        Else
            _FileHistoryCurrentIndexStack += TimeDif
            ' The last column never gets crossed, so it is written from its own bytes and time
            ' when the transfer reaches the total.
            If _CurrentValue >= _MaxSize Then
                Try
                    _FileHistorySpeed(SpeedIndex) = _FileHistoryWidth * 1000 \ _FileHistoryCurrentIndexStack
                Catch ex As DivideByZeroException
                    _FileHistorySpeed(SpeedIndex) = Long.MaxValue
                End Try
            End If
        End If


		_FileProgressTileTime = CurrentTime

		' Invoke is used even though this runs on the UI thread after the handle check above.
		Me.Invoke(OnPercentValueChanged)
		Invalidate()
		Update()
	End Sub

    Protected Overridable Sub _OnPercentValueChanged()
		RaiseEvent FilePercentChange(Me, _FilePercent)
	End Sub

    Protected Overridable Sub _OnSpeedValueChanged(e As SpeedValueEventArgs)
        RaiseEvent FileSpeedChange(Me, e)
    End Sub

    ''' <summary>
    ''' The setter clamps to 0 through FileMaximum but does not update the percentage or the speed
    ''' history.
    ''' </summary>
    Public Overridable Property FileProgressValue As Long
		Get
			Return _CurrentValue
		End Get
		Set(value As Long)
			_CurrentValue = Math.Min(Math.Max(0, value), _MaxSize)
			Invalidate()
			Update()
		End Set
	End Property

	Public Overridable ReadOnly Property FileMaximum As Long
		Get
			Return _MaxSize
		End Get
	End Property

	Public Overridable Function FilePercent() As Double
		Return _FilePercent
	End Function

	''' <summary>
	''' Delegates made once and reused for each Invoke call.
	''' </summary>
	Protected __FileProgressIncrementValue As System.Action(Of Long) = AddressOf _FileProgressIncrementValue
	Protected OnPercentValueChanged As System.Action = AddressOf _OnPercentValueChanged
	Protected OnSpeedValueChanged As System.Action(Of SpeedValueEventArgs) = AddressOf _OnSpeedValueChanged
	''' <summary>
	''' A tall FileTransport bar gets a white background behind the graph; every other case fills
	''' with BackColor.
	''' </summary>
	Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
		Dim brBkg As Brush
		Select Case _ViewType
			Case ProgressType.FileTransport
				If Me.Height <= 40 Then
					brBkg = New SolidBrush(BackColor)
					Try
						e.Graphics.FillRectangle(brBkg, e.ClipRectangle)
					Finally
						If brBkg IsNot Nothing Then brBkg.Dispose()
					End Try
				Else
					e.Graphics.FillRectangle(Brushes.White, e.ClipRectangle)
				End If
			Case Else
				brBkg = New SolidBrush(BackColor)
				Try
					e.Graphics.FillRectangle(brBkg, e.ClipRectangle)
				Finally
					If brBkg IsNot Nothing Then brBkg.Dispose()
				End Try
		End Select
	End Sub
	Protected Sub DrawGridOverlay(e As PaintEventArgs)
		If Me.Height <= 40 Then Return

		Dim x, y As Single
		x = e.ClipRectangle.X + 1
		Dim Right As Single = e.ClipRectangle.Right - 1
		For Index As Integer = e.ClipRectangle.Height To 0 Step -15
			y = Index + e.ClipRectangle.Y
			e.Graphics.DrawLine(GridPen, x, y, Right, y)
		Next
		Dim NeedLinesCount As Integer = e.ClipRectangle.Width \ 40
		Dim IncVal As Single = e.ClipRectangle.Width / NeedLinesCount
		y = e.ClipRectangle.Y + 1
		Dim Bottom As Single = e.ClipRectangle.Bottom - 1
		Try
			For Index As Single = 0 To e.ClipRectangle.Width - (NeedLinesCount >> 1) Step IncVal
				x += e.ClipRectangle.X + IncVal
				e.Graphics.DrawLine(GridPen, x, y, x, Bottom)
			Next
		Catch
		End Try
	End Sub

    ''' <summary>
    ''' Draws the speed graph on a tall bar and, if DrawSpeed is set and the state is Run, a line
    ''' and label for the average speed; it returns until FileProgressStart has created the
    ''' stopwatch.
    ''' </summary>
    Protected Sub DrawFileSpeedOverlay(e As PaintEventArgs)
        Dim ValuePixelPerByte As Double
        Dim T As Stopwatch = _ProgressTime
        If T Is Nothing Then Return

        If Me.Height > 40 Then
            Dim MaxSpeed As Long, MinSpeed As Long = Long.MaxValue
            'Mesure maximum and minimum
            If _FileHistorySpeed IsNot Nothing Then

                'Mesure the first not Empty (-1) value of the History
                Dim LastElementIndex As Integer = 0
                ' Scanning stops at the first unfilled slot, so only the filled run of columns is
                ' measured.
                For Index As Integer = 1 To _FileHistorySpeed.GetUpperBound(0)
                    Dim value As Long = _FileHistorySpeed(Index)
                    If value < 0 Then Exit For
                    LastElementIndex = Index
                    MaxSpeed = Math.Max(MaxSpeed, value)
                    MinSpeed = Math.Min(MinSpeed, value)
                Next
                Dim TopOverlap As Long
                Try
                    ' The top of the scale is the multiple of &H6400000 above the highest speed;
                    ' if that overflows, the highest speed itself is used.
                    TopOverlap = Math.Max((MaxSpeed + &H6400000) \ &H6400000L * &H6400000L, &H200000)
                Catch ex As OverflowException
                    TopOverlap = MaxSpeed
                End Try
				Dim Bottom As Single = e.ClipRectangle.Bottom
				' Pixels per byte per second, also used to place the average-speed line below.
				ValuePixelPerByte = e.ClipRectangle.Height / TopOverlap
                Try
                    Dim index As Integer
                    Dim SpeedValue As Long
                    Dim Height As Single

                    ' Each filled column becomes a 1-pixel-wide bar rising from the bottom.
                    For index = 0 To LastElementIndex - 1
                        SpeedValue = _FileHistorySpeed(index)
                        Dim X As Single = e.ClipRectangle.X + index
                        Height = SpeedValue * ValuePixelPerByte
                        Dim BarTop As Single = Bottom - Height
                        e.Graphics.FillRectangle(_FileBrush, X, BarTop, 1, Height)
                    Next
                Catch
                End Try
                e.Graphics.DrawString("" + FormatBytes(MaxSpeed) + "/s", Control.DefaultFont, Brushes.Black, Point.Empty)
            End If
        End If
        If Not _DrawSpeed Then Exit Sub
        If _Action <> ProgressAction.Run Then Exit Sub
        If Me.Height <= 20 Then Exit Sub

        Dim CurrentTimeSeconds As Long = _ProgressTime.ElapsedMilliseconds
        ' Average over whole seconds, at least 1, e.g. 30,000,000 bytes after 12,500 ms is
        ' 30,000,000 \ 12 = 2,500,000 bytes per second.
        Dim TimeDiv = Math.Max(CurrentTimeSeconds \ 1000, 1)

        Dim ByteSpeed As Long = _CurrentValue \ TimeDiv
        Dim Text As String = FormatBytes(ByteSpeed) + "/s"
        Dim Y As Single = e.ClipRectangle.Bottom - (ByteSpeed * ValuePixelPerByte)

        ' FileSpeedChange is raised on every paint that gets this far, not only when the speed
        ' changes.
        OnSpeedValueChanged.Invoke(New SpeedValueEventArgs(Text, ByteSpeed))

        Dim TextSize As SizeF = e.Graphics.MeasureString(Text, Control.DefaultFont)
        ' Without a scale (a bar of 40 pixels or less) only the text is drawn, in the bottom-right
        ' corner.
        If ValuePixelPerByte > 0 Then
            e.Graphics.DrawLine(Pens.Black, e.ClipRectangle.X, Y, e.ClipRectangle.Right, Y)
            e.Graphics.DrawString(Text, Control.DefaultFont, Brushes.Black, e.ClipRectangle.Right - 2 - TextSize.Width, Y - 2 - TextSize.Height)
        Else
            e.Graphics.DrawString(Text, Control.DefaultFont, Brushes.Black, e.ClipRectangle.Right - 2 - TextSize.Width, e.ClipRectangle.Bottom - 2 - TextSize.Height)
        End If


    End Sub

    ''' <summary>
    ''' Divides by 1024 up to three times, so GB is the largest unit, e.g. 1,536 gives 1.50KB; plain
    ''' bytes get no decimals.
    ''' </summary>
    Public Function FormatBytes(Size As Long) As String
        Dim DHSize As Double
        Dim ByteString As String = ""
        DHSize = Size
        ByteString = "B"

        If DHSize >= 1024 Then
            DHSize = DHSize / 1024
            ByteString = "KB"
        End If
        If DHSize >= 1024 Then
            DHSize = DHSize / 1024
            ByteString = "MB"
        End If
        If DHSize >= 1024 Then
            DHSize = DHSize / 1024
            ByteString = "GB"
        End If
        Return If(ByteString = "B",
    DHSize.ToString("N0") + ByteString,
    DHSize.ToString("N2") + ByteString)
    End Function

    ''' <summary>
    ''' In FileTransport mode the fill comes from the byte counts; in other modes it comes from
    ''' Value/Maximum, and each paint also updates the percentage and raises FilePercentChange.
    ''' </summary>
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
		Dim PercentCur As Single
		Select Case _ViewType
			Case ProgressType.FileTransport
				PercentCur = _CurrentValue / _MaxSize

				Dim RunWidth As Single = PercentCur * e.ClipRectangle.Width
				If Me.Height <= 40 Then
					' A bar 40 pixels high or less has no graph, so it is filled with the strong
					' colour.
					e.Graphics.FillRectangle(_FileBrush, e.ClipRectangle.X, e.ClipRectangle.Y, RunWidth, e.ClipRectangle.Height)
				Else
					e.Graphics.FillRectangle(_BarBrush, e.ClipRectangle.X, e.ClipRectangle.Y, RunWidth, e.ClipRectangle.Height)
				End If
				DrawGridOverlay(e)
				DrawFileSpeedOverlay(e)
			Case Else
				If Maximum > 0 Then PercentCur = Value / Maximum

				_FilePercent = PercentCur * 100%
				_OnPercentValueChanged()

				PercentCur = PercentCur * e.ClipRectangle.Width
				e.Graphics.FillRectangle(_BarBrush, e.ClipRectangle.X, e.ClipRectangle.Y, PercentCur, e.ClipRectangle.Height)
		End Select

		' The percent and value texts appear only when DrawSpeed is off; both are centred, so they
		' overlap if both are enabled, and the value text shows the base Value and Maximum, not
		' the byte counts.
		If Not _DrawSpeed Then
			If _DrawPercent Then
				TextRenderer.DrawText(e.Graphics, _FilePercent.ToString("N0") + "%", Control.DefaultFont, e.ClipRectangle, Color.Black, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
			End If
			If _DrawValue Then
				TextRenderer.DrawText(e.Graphics, CStr(Value) + "/" + CStr(Maximum), Control.DefaultFont, e.ClipRectangle, Color.Black, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
			End If
		End If
		OnDrawBorder(e)
	End Sub

    ''' <summary>
    ''' Only FileTransport mode draws a border.
    ''' </summary>
    Protected Overridable Sub OnDrawBorder(e As PaintEventArgs)

        Select Case _ViewType
            Case ProgressType.Auto
            Case ProgressType.Flat
            Case ProgressType.Vista
            Case ProgressType.Windows8
            Case ProgressType.FileTransport
                With e.Graphics
                    .DrawRectangle(SystemPens.ControlDark, e.ClipRectangle.X + 1, e.ClipRectangle.Y, e.ClipRectangle.Width - 2, e.ClipRectangle.Height - 1)
                End With
        End Select

    End Sub

    ''' <summary>
    ''' Default brushes are skipped by StopBarBrush, so only brushes this instance created are
    ''' disposed.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
		StopBarBrush(_BarBrush)
		StopBarBrush(_FileBrush)
		MyBase.Dispose(disposing)
	End Sub

	''' <summary>
	''' Carries the formatted speed text and the raw bytes-per-second figure for FileSpeedChange.
	''' </summary>
	Public Class SpeedValueEventArgs
		Inherits EventArgs
		Protected _Value As Long
        Protected _Text As String

        Public Sub New(Text As String, Value As Long)
            _Text = Text
            _Value = Value
        End Sub

        Public ReadOnly Property Text As String
            Get
                Return _Text
            End Get
        End Property

		Public ReadOnly Property BytesPerSecond As Long
			Get
				Return _Value
			End Get
		End Property

	End Class
End Class
