' Holds the types shared by the image editing form. These are the kinds of editing step, the
' indices into the form's localized text table, the display text of a work list entry, the change
' event signature, and a rectangle figure locked to an aspect ratio and kept inside a maximum
' area. The figure clamps its origin when moved and derives one side from the other while it is
' resized. The status line constants sit in a separate localization module.
Imports System.ComponentModel
Imports WPImage

Partial Public Class frmWorkImage
    Inherits Form
    Implements RenraRia.Localization.ILocalizationResource

    Private Delegate Sub SetGlobalClipboardEnabled(ByVal Value As Boolean)

#Region "Enumerationen"

    Public Enum WorkType
        None
        ColorAdjustment
        Crop
        FilterMatrix
    End Enum

    ''' <summary>
    ''' Order matters because values index the _Resources table. The last four names mirror WorkType
    ''' so each step can find its caption.
    ''' </summary>
    Public Enum ResourceIndex
        NoImageLoaded
        [Default]
        SaveFailed
        None
        ColorAdjustment
        Crop
        FilterMatrix
    End Enum

#End Region 'Enumerationen

#Region "Klasse WorkListBoxItem"

    Partial Public Class WorkListBoxItem

        ''' <summary>
        ''' Picks the localized caption for the step and appends the parameter after a single space.
        ''' With an empty parameter only the caption is returned. An Action outside the four known
        ''' values falls back to its enum name.
        ''' </summary>
        Public ReadOnly Property Text As String
            Get
                Dim sPara As String = Parameter
                If String.IsNullOrEmpty(sPara) Then sPara = "" Else sPara = " " & sPara
                Select Case Action
                    Case WorkType.None
                        Return _Resources(ResourceIndex.None) & sPara
                    Case WorkType.ColorAdjustment
                        Return _Resources(ResourceIndex.ColorAdjustment) & sPara
                    Case WorkType.Crop
                        Return _Resources(ResourceIndex.Crop) & sPara
                    Case WorkType.FilterMatrix
                        Return _Resources(ResourceIndex.FilterMatrix) & sPara
                    Case Else
                        Return Action.ToString & sPara
                End Select
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Text
        End Function

    End Class 'Klasse WorkListBoxItem

#End Region 'Klasse WorkListBoxItem

#Region "Ereignisse"

    Public Delegate Sub ChangedEventHandler(ByVal Sender As frmWorkImage, ByVal Bitmap As RenraRia.Picture.ColorProfile.CMS.CMSBitmapData)

#End Region 'Ereignisse

#Region "RectangleFigure mit Seitenverhältnis"

    Public Class AspectRectangleFigure
        Inherits RectangleFigure
        ''' <summary>
        ''' Stores height divided by width. The constructor receives width over height and inverts
        ''' it.
        ''' </summary>
        Protected _Aspect As Double = 1.0
        ''' <summary>
        ''' An empty MaxSize disables every bound check in Origin and SetSizePoint.
        ''' </summary>
        Protected _MaxSize As SizeF

        Public Sub New(ByVal Origin As Point, ByVal Dimensions As Size, ByVal Aspect As Double, ByVal Path As Pen, ByVal Text As String, ByVal MaxSize As SizeF, Optional ByVal SetupMode As Boolean = False)
            MyBase.New(Origin, Dimensions, Path, Text, SetupMode)
            ' For example, Aspect 1.5 (3:2) gives 0.667, so a width of 300 yields a height of 200.
            _Aspect = 1.0 / Aspect
            _MaxSize = MaxSize
        End Sub

        Public Overrides Property Dimensions() As SizeF
            Get
                Return _Dimensions
            End Get
            Set(ByVal value As SizeF) ' the base property has a setter; a size set here is ignored
            End Set
        End Property

        Public Overrides Property Origin As PointF
            Get
                Return MyBase.Origin
            End Get
            Set(ByVal value As PointF)
                ' Right and bottom overflow are corrected before the left and top checks. A figure
                ' larger than MaxSize therefore ends up pinned at 0. With MaxSize 1000x800 and
                ' size 300x200, a move to (900,700) lands at (700,600).
                Dim x As Single = value.X
                Dim y As Single = value.Y
                If Not _MaxSize.IsEmpty Then
                    If (x + _Dimensions.Width) > _MaxSize.Width Then
                        x = _MaxSize.Width - _Dimensions.Width
                    End If
                    If (y + _Dimensions.Height) > _MaxSize.Height Then
                        y = _MaxSize.Height - _Dimensions.Height
                    End If
                    If (x < 0) Then
                        x = 0
                    End If
                    If (y < 0) Then
                        y = 0
                    End If
                End If
                MyBase.Origin = New PointF(x, y)
            End Set
        End Property

        ''' <summary>
        ''' Depending on which corner or edge is the anchor, the dragged point is stopped at the
        ''' anchor on the constrained axes so the rectangle cannot flip. The size is then the
        ''' absolute distance, limited to the room left inside MaxSize. It always returns True.
        ''' </summary>
        Public Overrides Function SetSizePoint(Value As Point, Optional Type As ChangeFigureMode = ChangeFigureMode.Resize, Optional DirectSet As Boolean = False) As Boolean
            Dim OriginP As PointF = CalcOriginToViewPosition(_Origin)
            Dim NewP As PointF = Value
            Dim _ResetX As Single
            Dim _ResetY As Single
            Select Case OriginPosition
                Case ContentAlignment.TopLeft
                    If (NewP.X < OriginP.X) Then
                        _ResetX = OriginP.X
                        NewP.X = _ResetX
                    End If
                    If (NewP.Y < OriginP.Y) Then
                        _ResetY = OriginP.Y
                        NewP.Y = _ResetY
                    End If
                Case ContentAlignment.MiddleLeft
                    If (NewP.X < OriginP.X) Then
                        _ResetX = OriginP.X
                        NewP.X = _ResetX
                    End If
                Case ContentAlignment.BottomLeft
                    If (NewP.X < OriginP.X) Then
                        _ResetX = OriginP.X
                        NewP.X = _ResetX
                    End If
                    If (NewP.Y > OriginP.Y) Then
                        _ResetY = OriginP.Y
                        NewP.Y = _ResetY
                    End If
                Case ContentAlignment.BottomCenter
                    If (NewP.Y > OriginP.Y) Then
                        _ResetY = OriginP.Y
                        NewP.Y = _ResetY
                    End If
                Case ContentAlignment.BottomRight
                    If (NewP.X > OriginP.X) Then
                        _ResetX = OriginP.X
                        NewP.X = _ResetX
                    End If
                    If (NewP.Y > OriginP.Y) Then
                        _ResetY = OriginP.Y
                        NewP.Y = _ResetY
                    End If
                Case ContentAlignment.MiddleRight
                    If (NewP.X > OriginP.X) Then
                        _ResetX = OriginP.X
                        NewP.X = _ResetX
                    End If
                Case ContentAlignment.TopRight
                    If (NewP.X > OriginP.X) Then
                        _ResetX = OriginP.X
                        NewP.X = _ResetX
                    End If
                    If (NewP.Y < OriginP.Y) Then
                        _ResetY = OriginP.Y
                        NewP.Y = _ResetY
                    End If
                Case ContentAlignment.TopCenter 'nur Y (oben)
                    If (NewP.Y < OriginP.Y) Then
                        _ResetY = OriginP.Y
                        NewP.Y = _ResetY
                    End If
            End Select
            Dim dim1 As SizeF = New SizeF(Math.Abs(NewP.X - OriginP.X), Math.Abs(NewP.Y - OriginP.Y))
            If Not _MaxSize.IsEmpty Then
                If (dim1.Width > (_MaxSize.Width - _Origin.X)) Then
                    dim1.Width = _MaxSize.Width - _Origin.X
                End If
                If (dim1.Height > (_MaxSize.Height - _Origin.Y)) Then
                    dim1.Height = _MaxSize.Height - _Origin.Y
                End If
                ' Height follows width when it still fits below the bottom limit; otherwise width
                ' follows height. With _Aspect 0.5, origin (0,0), MaxSize 1000x800 and a drag of
                ' 900x700, the result is 900x450. With _Aspect 2 the same drag gives 350x700.
                If (dim1.Width * _Aspect) <= (_MaxSize.Height - _Origin.Y) Then
                    dim1.Height = dim1.Width * _Aspect
                Else
                    dim1.Width = dim1.Height / _Aspect
                End If
            Else
                ' Without a maximum, width alone drives the size and the vertical drag distance is
                ' discarded.
                dim1.Height = dim1.Width * _Aspect
            End If
            _Dimensions = dim1
            ' Converts the anchor view point back into _Origin after the new size has been stored.
            _Origin = CalcViewPositionToOrigin(OriginP)
            Return True
        End Function

    End Class 'RectangleFigure mit Seitenverhältnis

#End Region 'RectangleFigure mit Seitenverhältnis

End Class 'frmWorkImage

Namespace RenraRia.Localization
    ''' <summary>
    ''' Teile der Statuszeile des Bearbeitungsfensters.
    ''' </summary>
    Friend Module Language
        ''' <summary>
        ''' Each constant carries its own surrounding spaces and punctuation, so the pieces can be
        ''' joined with values directly.
        ''' </summary>
        Public Const str_Aufloesung As String = " x "
        Public Const str_Pixel As String = " Pixel, "
        Public Const str_Farbtiefe As String = " Bit"
        Public Const str_Geaendert As String = "geändert"
    End Module
End Namespace
