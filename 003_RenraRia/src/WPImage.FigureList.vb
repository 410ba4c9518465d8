Imports System.ComponentModel

Partial Public Class WPImage
    Inherits System.Windows.Forms.UserControl

#Region "Global Events"
#End Region

#Region "Global Variables"

#End Region

#Region "Events"

    ''' <summary>
    ''' Zugriff auf die Figuren
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property Figures As List(Of FigureItem)
        Get
            Return _Figures
        End Get
        Set(ByVal value As List(Of FigureItem))
            _Figures = value
            ' A Nothing list is accepted. Each figure takes the control's origin alignment so all
            ' figures are placed the same way.
            If _Figures Is Nothing = False Then
                For i As Integer = 0 To _Figures.Count - 1
                    _Figures(i).OriginPosition = _OriginPosition
                Next i
            End If
            Refresh()
        End Set
    End Property
    ''' <summary>
    ''' Entfernt alle Figuren mit dem angegebenen Namen
    ''' </summary>
    ''' <param name="Name"></param>
    ''' <remarks></remarks>
    Public Sub RemoveFiguresByName(ByVal Name As String)
        If _CurrentFrame Is Nothing = False Then
            ' The selection is dropped before removal, so FigureDeSelected is raised while the
            ' figure is still in the list.
            If _CurrentFrame.Name = Name Then DeselectFigure()
        End If
        ' Walks backwards so RemoveAt does not shift unvisited entries. Only top-level figures are
        ' removed.
        For i As Integer = _Figures.Count - 1 To 0 Step -1
            If _Figures(i).Name.Equals(Name) = True Then
                _Figures.RemoveAt(i)
            End If
        Next i
        Invalidate()
        Update()
    End Sub
    ''' <summary>
    ''' Prüft ob eine Figur exisitiert. 
    ''' </summary>
    ''' <param name="Figure"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ContainsFigure(ByVal Figure As FigureItem) As Boolean
        ' Searches nested figures as well, through GetAllFigures.
        Return GetAllFigures.IndexOf(Figure) <> -1
    End Function
    ''' <summary>
    ''' Ermittelt den Index einer bestimmten Figur.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' Funktion ist nicht rekursive!!!
    ''' </remarks>
    Public Function GetIndexOfFigure(ByVal Figure As FigureItem) As Integer
        ' Top level only, so a figure inside a container gives -1.
        Return _Figures.IndexOf(Figure)
    End Function
    ''' <summary>
    ''' Gibt eine Liste mit allen Figuren zurück. Diese Funktion ist rekursiv!!!
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetAllFigures() As List(Of FigureItem)
        Dim Result As New List(Of FigureItem)
        'Alle Figuren durchlaufen
        For i = 0 To _Figures.Count - 1
            'Handelt es sich um einen Container
            Dim container As FigureContainer = TryCast(_Figures.Item(i), FigureContainer)
            If container Is Nothing = False Then
                'Alle Items aus dem Container übertragen
                GetAll(container, Result)
            Else
                'Normale Figur einfach übertragen
                Result.Add(_Figures.Item(i))
            End If
        Next i
        Return Result
    End Function
    ''' <summary>
    ''' geht rekusiv durch alle Container
    ''' </summary>
    ''' <param name="Container"></param>
    ''' <remarks></remarks>
    Private Sub GetAll(ByVal Container As FigureContainer, ByVal Result As List(Of FigureItem))
        'Alle Figuren durchlaufen
        Result.Add(Container.Figure)
        Dim erg As List(Of FigureItem) = Container.Figures
        For i = 0 To erg.Count - 1
            'Handelt es sich um einen Container
            Dim con As FigureContainer = TryCast(erg.Item(i), FigureContainer)
            If con Is Nothing = False Then
                'Alle Items aus dem Container übertragen
                GetAll(CType(erg(i), FigureContainer), Result)
            Else
                'Normale Figur einfach übertragen
                Result.Add(erg(i))
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Gibt alle Figuren die textfähig sind zurück
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetAllTextServerFigures() As List(Of FigureTextServer)
        Dim Result As New List(Of FigureTextServer)
        Dim erg As List(Of FigureItem) = Me.GetAllFigures
        For i = 0 To erg.Count - 1
            Dim container As FigureTextServer = TryCast(erg.Item(i), FigureTextServer)
            If container Is Nothing = False Then
                ' Only figures that are FigureTextServer instances, nested ones included, are
                ' returned.
                Result.Add(CType(erg(i), FigureTextServer))
            End If
        Next
        Return Result
    End Function
    ''' <summary>
    ''' Gibt alle Figuren die als Templates gespeichert werden zurück
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetAllTemplateFigures() As List(Of FigureItem)
        Dim Result As New List(Of FigureItem)
        Dim erg As List(Of FigureItem) = Me.GetAllFigures
        For i = 0 To erg.Count - 1
            ' Nested figures are included, because the list comes from GetAllFigures.
            If erg(i).IsTemplate = True Then
                Result.Add(erg(i))
            End If
        Next
        Return Result
    End Function
    ''' <summary>
    ''' Gibt eine Liste mit Figuren mit dem angegebenen Namen zurück.
    ''' </summary>
    ''' <param name="Name">Gesucht Name.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFiguresByName(ByVal Name As String, Optional ByVal IncludeContainerFigures As Boolean = False) As List(Of FigureItem)
        Dim Result As New List(Of FigureItem)
        Dim erg As List(Of FigureItem)
        If IncludeContainerFigures = True Then
            erg = GetAllFigures()
        Else
            ' Without the flag only top-level entries are checked, and containers are matched as
            ' themselves.
            erg = _Figures
        End If
        For i As Integer = 0 To erg.Count - 1
            If erg(i).Name.Equals(Name) = True Then Result.Add(erg(i))
        Next i
        Return Result
    End Function
    ''' <summary>
    ''' Gibt True zurück, wenn sich mindestens eine Figur mit dieser Namen in der Liste befindet.
    ''' </summary>
    ''' <param name="Name">gesuchte Name.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ExistFigureByName(ByVal Name As String, Optional ByVal IncludeContainerFigures As Boolean = False) As Boolean
        Dim erg As List(Of FigureItem)
        If IncludeContainerFigures = True Then
            erg = GetAllFigures()
        Else
            erg = _Figures
        End If
        For i As Integer = 0 To erg.Count - 1
            If erg(i).Name.Equals(Name) = True Then Return True
        Next i
        Return False
    End Function

    ''' <summary>
    ''' Gibt True zurück, wenn sich mindestens eine Figur mit dieser Namen in der Liste befindet.
    ''' </summary>
    ''' <param name="Type">gesuchte Name.</param>
    ''' <param name="IncludeContainerFigures"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ExistFigureByType(ByVal Type As Type, Optional ByVal IncludeContainerFigures As Boolean = False) As Boolean
        Dim erg As List(Of FigureItem)
        If IncludeContainerFigures = True Then
            erg = GetAllFigures()
        Else
            erg = _Figures
        End If
        For i As Integer = 0 To erg.Count - 1
            ' Compares exact runtime types, so subclasses of Type do not match.
            If erg(i).GetType.Equals(Type) = True Then Return True
        Next i
        Return False
    End Function

    ''' <summary>
    ''' Gibt eine Liste mit Figuren mit dem angegebenen Typ in der Liste zurück.
    ''' </summary>
    ''' <param name="Type">Gesucht Type.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFiguresByType(ByVal Type As Type, Optional ByVal IncludeContainerFigures As Boolean = False) As List(Of FigureItem)
        Dim Result As New List(Of FigureItem)
        Dim erg As List(Of FigureItem)
        If IncludeContainerFigures = True Then
            erg = GetAllFigures()
        Else
            erg = _Figures
        End If
        For i As Integer = 0 To erg.Count - 1
            If erg(i).GetType.Equals(Type) = True Then Result.Add(erg(i))
        Next i
        Return Result
    End Function
    ''' <summary>
    ''' Entfernt alle Figuren mit dem angegebenen Typ
    ''' </summary>
    ''' <param name="Type">Gesucht Type.</param>
    ''' <remarks></remarks>
    Public Sub RemoveFiguresByType(ByVal Type As Type, Optional ByVal IncludeContainerFigures As Boolean = False)
        If _CurrentFrame Is Nothing = False Then
            ' Exact type match only. The selection is dropped whenever its type matches, even when
            ' it sits inside a container and IncludeContainerFigures is False.
            If _CurrentFrame.GetType Is Type Then DeselectFigure()
        End If
        If IncludeContainerFigures = True Then
            For i As Integer = _Figures.Count - 1 To 0 Step -1
                ' A container of the matching type is removed as a whole. Otherwise its children
                ' are searched.
                If _Figures(i).GetType.Equals(Type) = True Then
                    _Figures.RemoveAt(i)
                Else
                    'Handelt es sich um einen Container
                    Dim container As FigureContainer = TryCast(_Figures.Item(i), FigureContainer)
                    If container Is Nothing = False Then
                        'Alle Items aus dem Container übertragen
                        RemoveByType(container, Type)
                    End If
                End If
            Next i
        Else
            For i As Integer = _Figures.Count - 1 To 0 Step -1
                If _Figures(i).GetType.Equals(Type) = True Then _Figures.RemoveAt(i)
            Next i
        End If
        Invalidate()
        If _UpdateCount = 0 Then
            Update()
        End If
    End Sub
    ''' <summary>
    ''' geht rekusiv durch alle Container
    ''' </summary>
    ''' <param name="Container"></param>
    ''' <param name="Type"></param>
    ''' <remarks></remarks>
    Private Sub RemoveByType(ByVal Container As FigureContainer, ByVal Type As Type)
        Dim erg As List(Of FigureItem) = Container.Figures
        Dim IsChanged As Boolean = False
        For i As Integer = erg.Count - 1 To 0 Step -1
            If erg(i).GetType.Equals(Type) = True Then
                erg.RemoveAt(i)
                IsChanged = True
                Continue For
            End If
            'Handelt es sich um einen Container
            Dim con As FigureContainer = TryCast(erg(i), FigureContainer)
            If con Is Nothing = False Then
                'Alle Items aus dem Container übertragen
                RemoveByType(CType(erg(i), FigureContainer), Type)
                Continue For
            End If
        Next i
        If IsChanged = True Then
            With Container
                .Figures.Clear()
                .Figures.AddRange(erg)
            End With
        End If
    End Sub
    ''' <summary>
    ''' Entfernt alle Figuren
    ''' </summary>
    ''' <remarks></remarks>
    Public Function RemoveAllFigures() As Boolean
        Dim IstGroesse As Integer = _Figures.Count
        ' Returns False for an empty list. This method neither clears the selection nor repaints.
        If IstGroesse = 0 Then Return False
        _Figures.RemoveRange(0, _Figures.Count)
        Return True
    End Function
    ''' <summary>
    ''' Löscht eine Figur aus der FigurenListe.
    ''' </summary>
    ''' <param name="Figure">Die zu löschende Figur.</param>
    ''' <remarks></remarks>
    Public Function RemoveFigure(ByVal Figure As FigureItem, Optional ByVal IncludeContainerFigures As Boolean = False) As Boolean
        Try
            ' The selection is cleared first, so FigureDeSelected is raised with source
            ' RemoveFigure before the figure leaves the list.
            If Figure Is Me._CurrentFrame Then
                SetCurrentFrameToNothing(True, EventSource.RemoveFigure)
            End If
            Dim IsChanged As Boolean = False
            If IncludeContainerFigures = True Then
                For i As Integer = _Figures.Count - 1 To 0 Step -1
                    If _Figures.Item(i) Is Figure = True Then
                        _Figures.RemoveAt(i)
                        IsChanged = True
                        Continue For
                    End If
                    ' A text client whose TextServer is the removed figure loses that link. This
                    ' counts as a change even if the figure itself is not found in the list.
                    If TypeOf _Figures.Item(i) Is FigureTextClient Then
                        Dim value As FigureTextClient = CType(_Figures.Item(i), FigureTextClient)
                        If value.TextServer Is Figure Then
                            value.TextServer = Nothing
                            IsChanged = True
                        End If
                        value = Nothing
                        Continue For
                    End If
                    'Handelt es sich um einen Container
                    If TypeOf _Figures.Item(i) Is FigureContainer Then
                        ' Or evaluates both sides, so the recursion always runs, even when
                        ' IsChanged is already True.
                        IsChanged = IsChanged Or RemoveAll(CType(_Figures.Item(i), FigureContainer), Figure)
                        Continue For
                    End If
                Next i
                Return IsChanged
            Else
                ' Without IncludeContainerFigures only the top level is searched, and text client
                ' links are left as they are.
                Return _Figures.Remove(Figure)
            End If
        Finally
            ' Runs on every path, including early returns and exceptions, so the view is always
            ' invalidated.
            Me.Invalidate()
            ' _UpdateCount above zero means an update batch is open. In that case the control only
            ' invalidates and leaves the repaint for later.
            If Me._UpdateCount = 0 Then Me.Update()
        End Try
    End Function

    ''' <summary>
    ''' Löscht eine Figur aus der FigurenListe.
    ''' </summary>
    ''' <param name="Figure">Die zu löschende Figur.</param>
    ''' <remarks></remarks>
    Private Function RemoveAll(ByVal Container As FigureContainer, ByVal Figure As FigureItem) As Boolean
        Dim IsChanged As Boolean = False
        Dim content As List(Of FigureItem) = Container.Figures
        ' Walks backwards so RemoveAt does not shift items that have not been visited yet.
        For i As Integer = content.Count - 1 To 0 Step -1
            If content.Item(i) Is Figure = True Then
                content.RemoveAt(i)
                IsChanged = True
                Continue For
            End If
            If TypeOf content.Item(i) Is FigureTextClient Then
                Dim client As FigureTextClient = CType(content.Item(i), FigureTextClient)
                If client.TextServer Is Figure Then
                    client.TextServer = Nothing
                    IsChanged = True
                End If
                client = Nothing
                Continue For
            End If
            'Handelt es sich um einen Container
            If TypeOf content.Item(i) Is FigureContainer Then
                IsChanged = IsChanged Or RemoveAll(CType(content.Item(i), FigureContainer), Figure)
                Continue For
            End If
        Next i
        Return IsChanged
    End Function
#End Region

#Region "BaseItem"
    ''' <summary>
    ''' Rotiert das BaseItem
    ''' </summary>
    ''' <param name="Angle"></param>
    ''' <remarks></remarks>
    Public Sub RotateBase(ByVal Angle As RotateFlipType)
        If _BaseItem Is Nothing Then Exit Sub
        Select Case Angle
            Case RotateFlipType.Rotate180FlipNone
                ' RotateFlipType names are turned into the opposite angle: Rotate270 passes 90 and
                ' Rotate90 passes 270. Flip and Rotate0 values do nothing.
                _BaseItem.Rotate(_BaseItem.Dimensions, 180)
            Case RotateFlipType.Rotate270FlipNone
                _BaseItem.Rotate(_BaseItem.Dimensions, 90)
            Case RotateFlipType.Rotate90FlipNone
                _BaseItem.Rotate(_BaseItem.Dimensions, 270)
            Case Else
        End Select
    End Sub
#End Region
#Region "Figure"
    ''' <summary>
    ''' Rotiert die Figuren
    ''' </summary>
    ''' <param name="Angle"></param>
    ''' <remarks></remarks>
    Public Sub RotateFigures(ByVal Angle As RotateFlipType)
        ' Uses the same angle mapping as RotateBase, so figures turn together with the picture.
        ' Only top-level entries are rotated here.
        If _BaseItem Is Nothing Then Exit Sub
        Select Case Angle
            Case RotateFlipType.Rotate180FlipNone
                For i = 0 To _Figures.Count - 1
                    _Figures(i).Rotate(_BaseItem.Dimensions, 180)
                Next i
            Case RotateFlipType.Rotate270FlipNone
                For i = 0 To _Figures.Count - 1
                    _Figures(i).Rotate(_BaseItem.Dimensions, 90)
                Next i
            Case RotateFlipType.Rotate90FlipNone
                For i = 0 To _Figures.Count - 1
                    _Figures(i).Rotate(_BaseItem.Dimensions, 270)
                Next i
            Case Else
        End Select
    End Sub
    ''' <summary>
    ''' wählt eine Figur zur Bearbeitung aus.
    ''' </summary>
    ''' <param name="Figure"></param>
    ''' <remarks></remarks>
    Public Sub SelectFigure(ByVal Figure As FigureItem, Optional ByVal SelectTextServer As Boolean = True)
        ' A call with Nothing, or while editing or display is switched off, changes nothing and
        ' raises no event.
        If Figure Is Nothing Then Exit Sub
        If _WorkFigures = False OrElse _ShowFigures = False Then Exit Sub
        Dim oldFrame As FigureItem = _CurrentFrame
        Try
            Me.BeginUpdate()
            ' The old selection is cleared inside the update batch. FigureDeSelected is raised
            ' only when SelectTextServer is True.
            SetCurrentFrameToNothing(SelectTextServer, EventSource.SelectFigure)
            _CurrentFrame = Figure
            _CurrentFrame.Selected = True
            ' A newly selected figure starts in resize mode. Deselecting returns to Move.
            _ActionType = MouseActionType.FrameResize
        Finally
            Me.EndUpdate(True)
        End Try
        Invalidate()
        If _UpdateCount = 0 Then Update()
        ' Raised after the repaint. oldFrame is Nothing when nothing was selected before.
        RaiseEvent FigureSelected(Me, _CurrentFrame, oldFrame, EventSource.SelectFigure)
    End Sub
    ''' <summary>
    ''' wählt eine Figur zur Bearbeitung aus.
    ''' </summary>
    ''' <param name="Figure"></param>
    ''' <remarks></remarks>
    Protected Sub SelectFigure(ByVal Figure As FigureItem, ByVal Source As EventSource, Optional ByVal SelectTextServer As Boolean = True)
        If Figure Is Nothing = True Then Exit Sub
        If _WorkFigures = False OrElse _ShowFigures = False Then Exit Sub
        Dim oldFrame As FigureItem = _CurrentFrame
        Try
            Me.BeginUpdate()
            ' The caller's source is combined with SelectFigure, so handlers can test for either
            ' flag.
            SetCurrentFrameToNothing(SelectTextServer, EventSource.SelectFigure Or Source)
            _CurrentFrame = Figure
            _CurrentFrame.Selected = True
            _ActionType = MouseActionType.FrameResize
        Finally
            Me.EndUpdate(True)
        End Try
        Invalidate()
        If _UpdateCount = 0 Then Update()
        RaiseEvent FigureSelected(Me, _CurrentFrame, oldFrame, EventSource.SelectFigure Or Source)
    End Sub

    Protected Sub SetCurrentFrameToNothing(ByVal SelectTextServer As Boolean, ByVal Source As EventSource)
        If _CurrentFrame Is Nothing = False Then
            _CurrentFrame.Selected = False
            Dim item As FigureItem = _CurrentFrame
            ' The selection is cleared before the event is raised, so handlers already see no
            ' current figure.
            _CurrentFrame = Nothing
            _ActionType = MouseActionType.Move
            Invalidate()
            If _UpdateCount = 0 Then Update()
            If SelectTextServer = True Then
                RaiseEvent FigureDeSelected(Me, item, Source)
            End If
        End If
    End Sub
    ''' <summary>
    ''' deselektiert das Rahmenelement
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DeselectFigure(Optional ByVal SelectTextServer As Boolean = True)
        SetCurrentFrameToNothing(SelectTextServer, EventSource.User)
    End Sub
    ''' <summary>
    ''' gibt das gerade ausgewählte Rahmenelement zurück.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SelectedFigure() As FigureItem
        Return _CurrentFrame
    End Function
#End Region
#Region "Rectangel"
    ''' <summary>
    ''' merkt sich die Lage des Bildes in der Ansicht
    ''' </summary>
    Protected Sub SetOrigin()
        _Origin = _PositionRectangle.Location
    End Sub
    ''' <summary>
    ''' der Bereich der Ansicht, in dem das Bild gezeichnet wird
    ''' </summary>
    Private Function iGetFrame() As Rectangle
        Return _DrawRectangle
    End Function
    ''' <summary>
    ''' setzt die Bildmaße auf Grundwerte
    ''' </summary>
    ''' <remarks></remarks>
    Protected Function GetPositionRectangle() As Rectangle
        Dim Result As Rectangle = Me.ClientRectangle
        Dim addscrollbar As Boolean = True
        ' The Select Case runs on True, so the first Case whose condition holds wins. The order
        ' matters: the two one-axis cases below are only reached when exactly one dimension is at
        ' least as large as the view.
        Select Case addscrollbar
            ' The picture fits on both axes, so no bars are shown and the full client area is
            ' returned.
            Case _PositionRectangle.Width <= Result.Width AndAlso _PositionRectangle.Height <= Result.Height
                HScrollBar.Visible = False
                VScrollBar.Visible = False
            ' The picture overflows on both axes, so both bars are shown and their sizes are
            ' subtracted from the usable area.
            Case _PositionRectangle.Width > Result.Width AndAlso _PositionRectangle.Height > Result.Height
                HScrollBar.Visible = True
                VScrollBar.Visible = True
                Result.Width -= VScrollBar.Width
                Result.Height -= HScrollBar.Height
            ' Showing the horizontal bar takes height from the view. The height check below
            ' therefore runs against the reduced height and can turn on the vertical bar too.
            Case _PositionRectangle.Width >= Result.Width
                If _PositionRectangle.Width > Result.Width Then
                    HScrollBar.Visible = True
                    Result.Height -= HScrollBar.Height
                Else
                    HScrollBar.Visible = False
                End If
                If _PositionRectangle.Height > Result.Height Then
                    VScrollBar.Visible = True
                    Result.Width -= VScrollBar.Width
                    If HScrollBar.Visible = False AndAlso _PositionRectangle.Width > Result.Width Then
                        HScrollBar.Visible = True
                        Result.Height -= HScrollBar.Height
                    End If
                Else
                    VScrollBar.Visible = False
                End If
            ' Same reasoning as the width case with the axes swapped: the vertical bar narrows the
            ' view before the width is checked.
            Case _PositionRectangle.Height >= Result.Height
                If _PositionRectangle.Height > Result.Height Then
                    VScrollBar.Visible = True
                    Result.Width -= VScrollBar.Width
                Else
                    VScrollBar.Visible = False
                End If
                If _PositionRectangle.Width > Result.Width Then
                    HScrollBar.Visible = True
                    Result.Height -= HScrollBar.Height
                Else
                    HScrollBar.Visible = False
                End If
        End Select
        ' The origin is recomputed after the bars are settled, because the usable area may have
        ' shrunk.
        SetOrigin()
        Return Result
    End Function
    ''' <summary>
    '''  Legt die Position des Bildes fest.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Function GetTwipsRectangle(ByVal ClientRect As Rectangle) As Rectangle
        Dim Result As Rectangle = ClientRect
        If _PositionRectangle.Width < ClientRect.Width Then
            Result.Width = _PositionRectangle.Width
            ' Centres the picture on an axis where it is smaller than the view. The shift by 1
            ' halves the gap: a 500 wide view and a 300 wide picture give X = 100. The value is
            ' written back so PointToView offsets by it.
            Result.X = (ClientRect.Width - _PositionRectangle.Width) >> 1
            _PositionRectangle.X = Result.X
        End If
        If _PositionRectangle.Height < ClientRect.Height Then
            Result.Height = _PositionRectangle.Height
            Result.Y = (ClientRect.Height - _PositionRectangle.Height) >> 1
            _PositionRectangle.Y = Result.Y
        End If
        Return Result
    End Function
    ''' <summary>
    '''  rechnet einen Punkt seiner vergrößerung bzw Verkleinerung zur Anzeige um
    ''' </summary>
    ''' <remarks></remarks>
    Public Function PointToView(ByVal Value As Point) As Point
        Dim Result As Point = Value
        Dim factor As Double = _ZoomFaktor
        ' A zoom factor of -1 means the factor is derived from the displayed width. For example, a
        ' 400 wide rectangle over an 800 wide base gives 0.5, so (100, 60) becomes (50, 30) plus
        ' the rectangle location.
        If factor = -1 Then
            ' Without a base item the point is returned unscaled and without the offset.
            If _BaseItem Is Nothing Then Return Result
            factor = _PositionRectangle.Width / _BaseItem.Dimensions.Width
        End If
        ' CInt rounds to the nearest integer, with halves going to the even value.
        Result.X = CInt(Result.X * factor)
        Result.Y = CInt(Result.Y * factor)
        Result.Offset(_PositionRectangle.Location)
        Return Result
    End Function
#End Region

End Class
