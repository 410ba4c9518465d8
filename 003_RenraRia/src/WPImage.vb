' A Windows Forms user control that shows a picture with hidden scroll bars and a corner button,
' and keeps zoom, origin, drawing rectangles and a list of figures drawn over the picture. Mouse
' behaviour is set by ActionType, which restores the cursor, ends any frame work and drops an
' unfinished figure tagged "WPMEDIAFIGURE" before taking the new mode. DrawFigure starts drawing:
' it clears the previous unfinished figure, switches to FrameDraw, then tags the new figure and
' makes it _CurrentFrame. _CurrentFrame and _Figures are the shared state tying these together.
Imports System.Threading
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports RenraRia.Dialog.Routinen.MouseAction
Imports RenraRia.Dialog.Routinen.Draw

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class WPImage
    Inherits System.Windows.Forms.UserControl

#Region " Component Designer generated code "

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base class dispose even if disposing the component container
        ' throws.
        Try
            If disposing Then
                ' components is only set when the designer adds non-control components, so it can
                ' be Nothing here.
                If Not (Me.components Is Nothing) Then
                    Me.components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WPImage))
        Me.VScrollBar = New System.Windows.Forms.VScrollBar()
        Me.HScrollBar = New System.Windows.Forms.HScrollBar()
        Me.btnAktion = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'VScrollBar
        '
        Me.VScrollBar.Location = New System.Drawing.Point(83, 0)
        Me.VScrollBar.Name = ""
        Me.VScrollBar.Size = New System.Drawing.Size(17, 83)
        Me.VScrollBar.TabIndex = 1
        '
        'HScrollBar
        '
        Me.HScrollBar.Location = New System.Drawing.Point(0, 83)
        Me.HScrollBar.Name = ""
        Me.HScrollBar.Size = New System.Drawing.Size(83, 17)
        Me.HScrollBar.TabIndex = 2
        '
        'btnAktion
        '
        Me.btnAktion.BackColor = System.Drawing.SystemColors.Control
        Me.btnAktion.FlatAppearance.BorderSize = 0
        Me.btnAktion.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(177, Byte), Integer))
        Me.btnAktion.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(183, Byte), Integer), CType(CType(217, Byte), Integer), CType(CType(237, Byte), Integer))
        Me.btnAktion.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAktion.Image = CType(resources.GetObject(""), System.Drawing.Image)
        Me.btnAktion.Location = New System.Drawing.Point(83, 83)
        Me.btnAktion.Name = ""
        Me.btnAktion.Padding = New System.Windows.Forms.Padding(0, 0, 1, 1)
        Me.btnAktion.Size = New System.Drawing.Size(17, 17)
        Me.btnAktion.TabIndex = 0
        Me.btnAktion.UseVisualStyleBackColor = False
        '
        'WPImage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.Controls.Add(Me.btnAktion)
        Me.Controls.Add(Me.HScrollBar)
        Me.Controls.Add(Me.VScrollBar)
        Me.Name = ""
        Me.Size = New System.Drawing.Size(100, 100)
        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' The scroll bars are public, so owners can read or handle them directly; they start hidden in
    ''' the constructor.
    ''' </summary>
    Public WithEvents VScrollBar As System.Windows.Forms.VScrollBar
    Public WithEvents HScrollBar As System.Windows.Forms.HScrollBar
    Friend WithEvents btnAktion As System.Windows.Forms.Button

#End Region

#Region "Events"

    ''' <summary>
    ''' Events for zoom, image and base-item changes, the pointer position over the picture, and the
    ''' figure lifecycle from drawing through selection, moving, resizing, scaling and clicks.
    ''' </summary>
    Public Event ZoomFactorChanged As ZoomFactorChangedEventHandler
    Public Event ImageChanged As ImageChangedEventHandler
    Public Event BaseItemChanged As BaseItemChangedEventHandler
    Public Event MousePositionAtPicture As MousePositionAtPictureEventHandler
    Public Event FigureReady As FigureReadyEventHandler
    Public Event FigureMove As FigureMoveEventHandler
    Public Event FigureResize As FigureResizeEventHandler
    Public Event FigureModify As FigureModifyEventHandler
    Public Event FigureSelected As FigureSelectedEventHandler
    Public Event FigureDeSelected As FigureDeSelectedEventHandler
    Public Event FigureOriginChanged As FigureOriginChangedEventHandler
    Public Event FigureScaled As FigureScaledEventHandler
    Public Event FigureDrawed As FigureDrawedEventHandler

    Public Event FigureClicked As FigureClickedEventHandler
    Public Event FigureDoubleClicked As FigureDoubleClickedEventHandler

#End Region

#Region "Variablen-Deklaration"

    Protected _BaseItem As BaseItem

    ''' <summary>
    ''' Starts at -1, below MinZoomFaktor.
    ''' </summary>
    Private _ZoomFaktor As Double = -1
    Private _Origin As Point
    Private _DrawRectangle As Rectangle
    Private _SourceRectangle As Rectangle
    Private _PositionRectangle As Rectangle

    Protected _ActionType As MouseActionType = MouseActionType.Move
    ''' <summary>
    ''' Alpha 128 makes both frame colours half transparent over the picture.
    ''' </summary>
    Protected _FrameForeColor As Color = Color.FromArgb(128, Color.Black)
    Protected _FrameBackColor As Color = Color.FromArgb(128, Color.White)
    Protected _FrameDrawPenWidth As Integer = 1
    ''' <summary>
    ''' The figure now being drawn or edited; when its name is "WPMEDIAFIGURE" it is still
    ''' unfinished and is removed from _Figures on a mode change.
    ''' </summary>
    Protected _CurrentFrame As FigureItem = Nothing
    Protected _FigureWork As ChangeFigureMode = ChangeFigureMode.None
    Protected _MouseSensitivity As Integer = 6
    Protected _AttachMouseWheelRedirector As Boolean = False
    Protected _FullFigureView As Boolean = True
    Protected _ScaleQuality As InterpolationMode = InterpolationMode.NearestNeighbor
    Protected _DrawFigureStarted As Boolean = False
    Protected _Inverse As Boolean = False
    Private _UpdateCount As Integer = 0
    Private _ShowFigures As Boolean = True
    Protected _WorkFigures As Boolean = True
    Protected _GridFigure As GridFigure
    Protected _FigureGrid As Boolean
    Protected _FigureGridSize As Measure
    Protected _Figures As New List(Of FigureItem)

    Private _Intern As Boolean = False
    Private _bPictureMove As Boolean = False
    Private _MouseOrigin As Point = Point.Empty
    Protected _MouseClickArea As Rectangle = Rectangle.Empty
    Protected _MouseDownPoint As Point = Point.Empty
    Private _CompositeMode As CompositingMode = CompositingMode.SourceOver

    Protected _HighLightingSelectedFigure As Boolean = False
    Protected _HighLightingSelectedFigureTransparency As Integer = 128


    ''' <summary>
    ''' Shared, so changing these limits affects every WPImage instance at once.
    ''' </summary>
    Public Shared MinZoomFaktor As Single = 0.001F
    Public Shared MaxZoomFaktor As Single = 20.0F
    Protected _DoWorkImage As Boolean
    Protected _WorkPenWidth As Single = 10
    Protected _WorkFontSize As Single = 80
    Protected _WorkFont As String = "Arial"
    Protected _OriginPosition As ContentAlignment = ContentAlignment.MiddleCenter

#End Region

#Region "Konstruktor"

    Public Sub New()
        MyBase.New()

        InitializeComponent()

        ' Selectable lets the control take focus; AllPaintingInWmPaint with OptimizedDoubleBuffer
        ' paints into a back buffer to avoid flicker.
        SetStyle(ControlStyles.Selectable, True)
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.OptimizedDoubleBuffer, True)

        ' UpdateStyles applies the styles set above to the already created control.
        UpdateStyles()

        HScrollBar.Visible = False
        VScrollBar.Visible = False
        ' Taken from the client area at construction, which is 100 by 100 from
        ' InitializeComponent.
        _DrawRectangle = ClientRectangle
    End Sub

#End Region

#Region "Properties"

    <Description("Legt fest, ob beim Scrollen der Mauszeiger über den Control sein muss."), DefaultValue(GetType(Boolean), "False")>
    Public Property AttachMouseWheelRedirector() As Boolean
        Get
            Return _AttachMouseWheelRedirector
        End Get
        Set(ByVal value As Boolean)
            ' Acting only on a real change keeps Attach and Detach from being called twice for the
            ' same state.
            If value <> _AttachMouseWheelRedirector Then
                _AttachMouseWheelRedirector = value
                If value Then
                    MouseWheelRedirector.Attach(Me)
                Else
                    MouseWheelRedirector.Detach(Me)
                End If
            End If
        End Set
    End Property

    <DefaultValue(GetType(Boolean), "True"), Category("Behavior")>
    Public Property FullFigureView() As Boolean
        Get
            Return _FullFigureView
        End Get
        Set(ByVal value As Boolean)
            If _FullFigureView <> value Then
                _FullFigureView = value
                ' Repainting is skipped when there are no figures, since the flag only affects how
                ' figures are shown; Update after Invalidate forces the paint to happen at once.
                If _Figures IsNot Nothing AndAlso _Figures.Count <> 0 Then
                    Me.Invalidate()
                    Me.Update()
                End If
            End If
        End Set
    End Property

    <Category("Behavior"), DefaultValue(GetType(System.Drawing.Color), "Black")>
    Public Overridable Property FrameForeColor() As Color
        Get
            Return _FrameForeColor
        End Get
        Set(ByVal value As Color)
            _FrameForeColor = value
        End Set
    End Property

    <Category("Behavior"), DefaultValue(GetType(System.Drawing.Color), "White")>
    Public Overridable Property FrameBackColor() As Color
        Get
            Return _FrameBackColor
        End Get
        Set(ByVal value As Color)
            _FrameBackColor = value
        End Set
    End Property

    <Category("Behavior"), DefaultValue(GetType(Integer), "1")>
    Public Overridable Property FrameDrawPenWidth() As Integer
        Get
            Return _FrameDrawPenWidth
        End Get
        Set(ByVal value As Integer)
            _FrameDrawPenWidth = value
        End Set
    End Property

    <Category("Behavior"), DefaultValue(GetType(InterpolationMode), "NearestNeighbor")>
    Public Overridable Property ScaleQuality() As InterpolationMode
        Get
            Return _ScaleQuality
        End Get
        Set(ByVal value As InterpolationMode)
            ' While _UpdateCount is nonzero the control is only invalidated and repaints later
            ' instead of synchronously.
            If value <> _ScaleQuality Then
                _ScaleQuality = value
                Me.Invalidate()
                If _UpdateCount = 0 Then Me.Update()
            End If
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Overridable Property ActionType() As MouseActionType
        Get
            Return _ActionType
        End Get
        Set(ByVal value As MouseActionType)
            ' Leaving any mode cancels a running picture pan and restores the default cursor.
            If _bPictureMove Then
                _bPictureMove = False
                If Me.Cursor IsNot Cursors.Default Then
                    Me.Cursor = Cursors.Default
                End If
            End If
            ' An unfinished drawn figure is taken out of _Figures before frame work ends, so a
            ' half-drawn shape does not remain.
            If _CurrentFrame IsNot Nothing Then
                If _CurrentFrame.Name.Equals("WPMEDIAFIGURE") Then
                    _Figures.Remove(_CurrentFrame)
                End If
                EndFrameWork()
            End If
            ' This check comes after the cleanup, so frame work is ended even when the new mode is
            ' rejected.
            If _WorkFigures = False AndAlso (value <> MouseActionType.None OrElse value = MouseActionType.Move) Then Return
            _ActionType = value
            Select Case _ActionType
                Case MouseActionType.None
                    If Me.Cursor IsNot Cursors.Default Then Me.Cursor = Cursors.Default
                Case MouseActionType.Move
                    If Me.Cursor IsNot Cursors.Default Then
                        Me.Cursor = Cursors.Default
                    End If
                    ' Switching to Move ends frame work a second time, here regardless of whether
                    ' a figure was current.
                    EndFrameWork()
                ' The cross cursor signals that the next mouse drag draws the figure.
                Case MouseActionType.FrameDraw
                    If Me.Cursor IsNot Cursors.Cross Then
                        Me.Cursor = Cursors.Cross
                    End If
                Case MouseActionType.FrameResize
                    If Me.Cursor IsNot Cursors.Default Then Me.Cursor = Cursors.Default
            End Select
        End Set
    End Property

#End Region

#Region "Funktionen"

    ''' <summary>
    ''' Returns the same figure passed in, now tagged and selected as the current frame; it is not
    ''' added to _Figures here.
    ''' </summary>
    Public Function DrawFigure(ByVal figure As FigureItem) As FigureItem
        ' A null figure leaves the current mode and frame untouched.
        If figure Is Nothing Then Return Nothing
        If _CurrentFrame IsNot Nothing Then
            ' Unlike the ActionType setter, the name is checked for Nothing or empty before
            ' comparing.
            If String.IsNullOrEmpty(_CurrentFrame.Name) = False _
                AndAlso _CurrentFrame.Name.Equals("WPMEDIAFIGURE") Then
                _Figures.Remove(_CurrentFrame)
            End If
            EndFrameWork()
        End If
        ' Reset before the mode switch so drawing of the new figure starts fresh.
        _DrawFigureStarted = False
        ' The setter runs before _CurrentFrame is replaced, so its removal step cannot drop the
        ' new figure.
        ActionType = MouseActionType.FrameDraw
        ' The tag marks the figure as unfinished, so a later mode change removes it from _Figures
        ' if it is still current.
        figure.SetName("WPMEDIAFIGURE")
        ' The new figure takes the control's origin alignment, which defaults to MiddleCenter.
        figure.OriginPosition = _OriginPosition
        figure.Selected = True
        _CurrentFrame = figure

        Return figure
    End Function

    Public Function GetNewDrawPen() As Pen
        ' Each call creates a new Pen on a new HatchBrush whose checkerboard alternates the fore
        ' and back frame colours, so the frame stays visible on light and dark pictures; the
        ' caller owns and disposes both.
        Return New Pen(New HatchBrush(HatchStyle.LargeCheckerBoard, _FrameForeColor, _FrameBackColor), _FrameDrawPenWidth)
    End Function

#End Region
End Class
