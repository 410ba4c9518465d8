Imports System.Drawing.Drawing2D

''' <summary>
''' controllo immagine
''' </summary>
Partial Class WPImage : Inherits UserControl

#Region " Figure "

  Partial Public Class TextFigure : Inherits FigureItem : Implements FigureTextClient

    ''' <summary>
    ''' ottiene l'area coperta della figura
    ''' </summary>
    ''' <param name="g"></param>
    ''' <returns></returns>
    Public Overrides Function DrawingRegion(ByVal imgView As WPImage, ByVal g As Graphics) As Region

      Dim rTmp As Region
      Dim sf As New StringFormat(StringFormatFlags.MeasureTrailingSpaces)

      Try
        ' Any value outside the nine ContentAlignment members leaves the format at its defaults.
        Select Case _Alignment
          Case ContentAlignment.BottomCenter
            sf.Alignment = StringAlignment.Center
            sf.LineAlignment = StringAlignment.Far
          Case ContentAlignment.BottomLeft
            sf.Alignment = StringAlignment.Near
            sf.LineAlignment = StringAlignment.Far
          Case ContentAlignment.BottomRight
            sf.Alignment = StringAlignment.Far
            sf.LineAlignment = StringAlignment.Far
          Case ContentAlignment.MiddleCenter
            sf.Alignment = StringAlignment.Center
            sf.LineAlignment = StringAlignment.Center
          Case ContentAlignment.MiddleLeft
            sf.Alignment = StringAlignment.Near
            sf.LineAlignment = StringAlignment.Center
          Case ContentAlignment.MiddleRight
            sf.Alignment = StringAlignment.Far
            sf.LineAlignment = StringAlignment.Center
          Case ContentAlignment.TopCenter
            sf.Alignment = StringAlignment.Center
            sf.LineAlignment = StringAlignment.Near
          Case ContentAlignment.TopLeft
            sf.Alignment = StringAlignment.Near
            sf.LineAlignment = StringAlignment.Near
          Case ContentAlignment.TopRight
            sf.Alignment = StringAlignment.Far
            sf.LineAlignment = StringAlignment.Near
        End Select

        Dim strTmp As String
        If _TextServer Is Nothing Then
          strTmp = _Text
        Else
          strTmp = _TextServer.FormattedText(_Text)

          ' With a text server the formatted text can change, so an empty layout size clears the
          ' cache and the text is measured again below.
          If _Dimensions.IsEmpty Then
            '
            ' dimensioni non corrette o ancora non specificate, provvediamo a correggerle
            '
            _MeasureStringSize = Size.Empty
          End If
        End If

        ' The fallback to the figure name comes before measuring, so an empty text is measured as
        ' the name.
        If String.IsNullOrEmpty(strTmp) Then strTmp = _Name

        ' The measured size is cached and only recomputed when it is empty, so new text or a new
        ' font is not measured again unless something clears this field.
        If _MeasureStringSize.IsEmpty Then
          ' The font size is converted from screen units to image units. It is divided by the
          ' screen DPI and multiplied by the image's vertical resolution, so size 12 at 96 DPI on
          ' a 300 DPI image measures with 37.5.
          Using font1 As New Font(_FontFamilyName, _FontSize / g.DpiX * imgView._BaseItem.VerticalResolution)
            _MeasureStringSize = Size.Ceiling(g.MeasureString(
                strTmp, font1, _Dimensions, sf))
          End Using
        End If

        If _RelativeTextSize Then
          '
          ' dimensionamento relativo dei figureTesto
          '
          Dim StatoGraphic As GraphicsState = g.Save()

          Dim RectIni As RectangleF = imgView.RectangleToView(New Rectangle(Point.Round(_Origin), Size.Ceiling(_Dimensions)))
          Dim Scala As Single = imgView.ZoomFactor
          If Scala < 0.0F Then Scala = imgView.GetZoomFactor
          Dim path As GraphicsPath = New GraphicsPath()
          Dim transf As New Matrix()
          transf.Translate(RectIni.X, RectIni.Y)
          transf.Rotate(-_Degrees)
          path.Transform(transf)

          '
          ' modifichiamo la posizione di disegno primario per disegnare la figura
          ' successivamente
          '
          RectIni.Location = New PointF(-RectIni.Width / 2, -RectIni.Height / 2)
          ' With zero width the text has no box to align in. The anchor moves up by a further half
          ' height for middle alignments and a full height for bottom ones; for a height of 20
          ' that is 10 or 20 more.
          If RectIni.Width = 0 Then
            If _Alignment = ContentAlignment.MiddleLeft OrElse
               _Alignment = ContentAlignment.MiddleCenter OrElse
               _Alignment = ContentAlignment.MiddleRight Then
              RectIni.Y -= RectIni.Height / 2
            ElseIf _Alignment = ContentAlignment.BottomLeft OrElse
                   _Alignment = ContentAlignment.BottomCenter OrElse
                   _Alignment = ContentAlignment.BottomRight Then
              RectIni.Y -= RectIni.Height
            End If
          End If

          transf.Dispose()
          transf = New Matrix
          transf.Translate(RectIni.Width / 2, RectIni.Height / 2)
          If _Angle <> 0 Then
            transf.Rotate(_Angle)
          End If
          path.Transform(transf)
          ' Bounds is already turned and placed, so the region is its view rectangle (the frame
          ' DrawSelectedFigure draws); the transforms act on the empty path or are the identity.
          path.AddRectangle(imgView.RectangleToView(Rectangle.Ceiling(Bounds)))
          transf.Dispose()
          transf = New Matrix
          path.Transform(transf)
          transf.Dispose()

          rTmp = New Region(path)
          path.Dispose()
          g.Restore(StatoGraphic)

        ElseIf _Degrees = 0 AndAlso _Angle = 0 Then
          '
          ' dimensionamento assoluto dei figureTesto
          '
          rTmp = New Region(imgView.RectangleToView(New Rectangle(Point.Round(_Origin), Size.Ceiling(_Dimensions))))

        Else
          '
          ' Ruotiamo la fotografia e calcoliamo le posizioni delle bounds
          '
          Dim ImgBounds As RectangleF = imgView.RectangleToView(New Rectangle(Point.Round(_Origin), Size.Ceiling(_Dimensions)))

          Dim mx As New Matrix
          mx.Translate(ImgBounds.X + (ImgBounds.Width / 2), ImgBounds.Y + (ImgBounds.Height / 2))

          ' The bounds are recentred on the origin so that the rotation by _Degrees plus _Angle
          ' pivots around the centre of the text; a 100 by 40 box starts at (-50, -20).
          ImgBounds.Location = New PointF(-ImgBounds.Width / 2, -ImgBounds.Height / 2)

          ' This rotates by the sum of _Degrees and _Angle, while the relative path rotates by
          ' minus _Degrees.
          mx.Rotate(_Degrees + _Angle)
          rTmp = New Region(ImgBounds)
          rTmp.Transform(mx)
        End If
      Finally
        ' The format is disposed even when measuring or building the region throws; in that case
        ' no region is returned.
        sf.Dispose()
      End Try
      Return rTmp
    End Function

  End Class

  ''' <summary>
  ''' figura etichetta
  ''' </summary>
  Public Class LabelFigure : Inherits TextFigure

#Region " Type "
    ''' <summary>
    ''' posizione delle etichette
    ''' </summary>
    Public Enum posLabel
      Down
      Up
    End Enum
#End Region

#Region " Variabili "
    ''' <summary>
    ''' figura primaria di questa etichetta
    ''' </summary>
    Protected WithEvents _FigureParent As FigureItem = Nothing
    ''' <summary>
    ''' colore di sfondo
    ''' </summary>
    Protected _BackColor As Color
    ''' <summary>
    ''' posizione dell"etichetta
    ''' </summary>
    Protected _LabelPos As posLabel
#End Region

#Region " New "
    ''' <summary>
    ''' costruttore
    ''' </summary>
    ''' <param name="FigureParent">figura primaria di questa etichetta</param>
    ''' <param name="Text">testo dell"etichetta</param>
    ''' <param name="TextColor">colore del testo</param>
    ''' <param name="BackColor">colore dello sfondo</param>
    ''' <param name="FontFamilyName">font</param>
    ''' <param name="FontSize">dimensione del font</param>
    ''' <param name="LabelPos">posizione dell"etichetta, up or down</param>
    Public Sub New(ByVal FigureParent As FigureItem, ByVal Text As String, ByVal TextColor As Color,
                   ByVal BackColor As Color, ByVal FontFamilyName As String, ByVal FontSize As Single, ByVal Tag As String,
                   ByVal LabelPos As posLabel)
      ' The tag becomes the figure name, which the inherited region code uses when the text is
      ' empty.
      _FigureParent = FigureParent
      _Name = Tag
      _Text = Text
      _LabelPos = LabelPos
      Alignment = ContentAlignment.MiddleCenter
      _TextColor = TextColor
      _BackColor = BackColor
      Me.FontFamilyName = FontFamilyName
      _FontSize = FontSize
    End Sub

#End Region

    Public Overrides Sub DrawFigure(ByVal imgView As WPImage, ByVal g As Graphics)

      Dim FS As Single = _FontSize
      Dim Ff As String = FontFamilyName
      ' In work-image mode the viewer's work font and size replace the label's own.
      If imgView._DoWorkImage Then
        FS = imgView._WorkFontSize
        Ff = imgView._WorkFont
      End If
      Using nFont As New Font(Ff, FS, _FontStyle)

        ' The size is measured again on every draw, so any size set from outside is overwritten.
        _Dimensions = TextRenderer.MeasureText(_Text, nFont)
        Dim StatoGraphic As GraphicsState = Nothing

        Try
          StatoGraphic = g.Save()
          g.CompositingMode = CompositingMode.SourceOver
          Dim RectTesto As Rectangle = Nothing
          ' The label is anchored at the horizontal centre of the parent bounds, on its top edge
          ' for Up and its bottom edge for Down, so a parent figure is required here.
          Select Case _LabelPos
            Case posLabel.Up
              With _FigureParent.Bounds
                _Origin.X = .X + (.Width / 2)
                _Origin.Y = .Y
              End With
            Case posLabel.Down
              With _FigureParent.Bounds
                _Origin.X = .X + (.Width / 2)
                _Origin.Y = .Y + .Height
              End With
          End Select
          RectTesto = New Rectangle(imgView.PointToView(Point.Ceiling(_Origin)), Size.Ceiling(_Dimensions))
          Dim delta As Point = Nothing

          ' Shifting by half the width, rounded down by the right shift, centres the box on the
          ' anchor; a width of 51 moves it left by 25.
          RectTesto.X -= (RectTesto.Width >> 1)
          Select Case _LabelPos
            Case posLabel.Up
              RectTesto.Y -= RectTesto.Height
              ' In work-image mode the box is pushed a further half pen width away from the
              ' parent, clear of its outline.
              If imgView._DoWorkImage Then RectTesto.Y -= imgView._WorkPenWidth / 2
            Case Else
              If imgView._DoWorkImage Then RectTesto.Y += imgView._WorkPenWidth / 2
          End Select

          ' Two pixels of padding go on each side, so a 60 by 15 text gives a 64 by 19 box once
          ' the height is raised below.
          RectTesto.X -= 2
          RectTesto.Width += 4
          Select Case _LabelPos
            Case posLabel.Up
              ' Labels above keep a 5 pixel gap from the parent and labels below a 1 pixel gap.
              ' delta carries a view offset that PointToImage converts to image units.
              RectTesto.Y -= 5
              delta.Y -= 5
            Case Else
              RectTesto.Y += 1
              delta.Y += 5
          End Select
          delta = imgView.PointToImage(delta)
          _Origin.X += delta.X
          _Origin.Y += delta.Y

          RectTesto.Height += 4
          ' An empty background colour skips the fill and leaves the image visible behind the
          ' text.
          If _BackColor.IsEmpty = False Then
            Using bBrush As New SolidBrush(_BackColor)
              g.FillRectangle(bBrush, RectTesto)
            End Using
          End If
          ' After drawing, the stored origin and size become the padded box converted back to
          ' image coordinates, replacing the anchor computed above.
          Dim RLocal As Rectangle = imgView.RectangleToImage(RectTesto)
          _Dimensions = RLocal.Size
          _Origin = imgView.RectangleToImage(RectTesto).Location
          '
          ' ricordarsi che l"origine è nell"angolo superiore sinistro delle bounds specifiche
          '
          RectTesto.Offset(2, 2)
          ' The text rectangle is the box shrunk back by the padding, inset 2 pixels on each side.
          RectTesto.Width -= 4
          RectTesto.Height -= 4
          TextRenderer.DrawText(g, _Text, nFont, RectTesto, _TextColor)

        Finally
          ' This restores the state saved above even if drawing throws, undoing the compositing
          ' mode change.
          g.Restore(StatoGraphic)
        End Try
      End Using
    End Sub
    ''' <summary>
    ''' Disegna la figura selezionata
    ''' </summary>
    ''' <param name="imgView">immagine chiamante</param>
    ''' <param name="g">grafica di disegno</param>
    ''' <param name="selBrush">pennello di selezione</param>
    ''' <param name="penWidth">spessore del pen</param>
    Public Overrides Sub DrawSelectedFigure(ByVal imgView As WPImage, ByVal g As Graphics,
                                            ByVal selBrush As Brush, ByVal penWidth As Integer)
      ' This uses the same layout as DrawFigure, but always with the label's own font and without
      ' the pen-width offset.
      Using nFont As New Font(FontFamilyName, _FontSize, _FontStyle)
        '
        ' Figure con testo, ad esempio Label, verifichiamo la dimensione del testo e rivediamo la bounds della figura
        '
        _Dimensions = TextRenderer.MeasureText(_Text, nFont)
        Dim StatoGraphic As GraphicsState = Nothing

        Try
          StatoGraphic = g.Save()
          g.CompositingMode = CompositingMode.SourceOver
          Dim RectTesto As Rectangle = Nothing
          Select Case _LabelPos
            Case posLabel.Up
              With _FigureParent.Bounds
                _Origin.X = .X + (.Width / 2)
                _Origin.Y = .Y
              End With
            Case posLabel.Down
              With _FigureParent.Bounds
                _Origin.X = .X + (.Width / 2)
                _Origin.Y = .Y + .Height
              End With
          End Select
          RectTesto = New Rectangle(imgView.PointToView(Point.Ceiling(_Origin)), Size.Ceiling(_Dimensions))
          Dim delta As Point = Nothing

          RectTesto.X -= (RectTesto.Width >> 1)
          Select Case _LabelPos
            Case posLabel.Up
              RectTesto.Y -= RectTesto.Height
          End Select

          RectTesto.X -= 2
          RectTesto.Width += 4
          Select Case _LabelPos
            Case posLabel.Up
              RectTesto.Y -= 5
              delta.Y -= 5
            Case Else
              RectTesto.Y += 1
              delta.Y += 5
          End Select
          delta = imgView.PointToImage(delta)
          _Origin.X += delta.X
          _Origin.Y += delta.Y

          RectTesto.Height += 4
          ' The background is filled only when a colour is set; the selection outline is drawn
          ' in either case.
          If _BackColor.IsEmpty = False Then
            Using bBrush As New SolidBrush(_BackColor)
              g.FillRectangle(bBrush, RectTesto)
            End Using
          End If
          '
          ' mostriamo la figura con i riferimenti specifici
          '
          Using selPen As New Pen(selBrush, penWidth)
            g.DrawRectangle(selPen, RectTesto)
          End Using
          Dim RLocal As Rectangle = imgView.RectangleToImage(RectTesto)
          _Dimensions = RLocal.Size
          _Origin = imgView.RectangleToImage(RectTesto).Location
          '
          ' ricordarsi che l"origine è nell"angolo superiore sinistro delle bounds specifiche
          '
          RectTesto.Offset(2, 2)
          RectTesto.Width -= 4
          RectTesto.Height -= 4
          TextRenderer.DrawText(g, _Text, nFont, RectTesto, _TextColor)

        Finally
          g.Restore(StatoGraphic)
        End Try
      End Using

    End Sub
    ''' <summary>
    ''' figura fonte della figura secondaria Label
    ''' </summary>
    Public ReadOnly Property ParentFigure As FigureItem
      Get
        Return _FigureParent
      End Get
    End Property
  End Class

  ''' <summary>
  ''' figura raggruppamento multiplo
  ''' </summary>
  <Serializable()> Partial Public Class GroupFigure : Inherits FigureItem
    Implements FigureContainer

#Region " Variabili "
    ''' <summary>
    ''' lista delle figure multitple
    ''' </summary>
    Protected _Figures As New List(Of FigureItem)
    ''' <summary>
    ''' se vero possiamo ridimensionare le figure o spostarle
    ''' </summary>
    Private _CanResize As Boolean
    ''' <summary>
    ''' se diversa da nothing indichiamo la figura primaria per lo spostamento delle figure
    ''' </summary>
    Private _PrimaryFigureItem As FigureItem
#End Region

#Region " Public "
    ''' <summary>
    ''' se vero, nella dimensione del gruppo si conta la dimensione del primo elemento senza dimensioni, ubn bottone con etichetta
    ''' </summary>
    Public Property PrintByEmptyElement As Boolean

#End Region

#Region " New "

    ''' <summary>
    ''' costruttore generico
    ''' </summary>
    Public Sub New()
      ' New groups can resize, have no primary figure and count empty elements in their size by
      ' default.
      CanResize = True
      PrimaryFigureItem = Nothing
      PrintByEmptyElement = True
    End Sub

#End Region

#Region " Properties "

    Public Property CanResize As Boolean
      Get
        Return _CanResize
      End Get
      Set(value As Boolean)
        _CanResize = value
      End Set
    End Property
    ''' <summary>
    ''' nome della figura primaria per lo spostamento di tutto il lavoro
    ''' </summary>
    Public Property PrimaryFigureItem As FigureItem
      Get
        Return _PrimaryFigureItem
      End Get
      Set(value As FigureItem)
        _PrimaryFigureItem = value
      End Set
    End Property

    Public Overrides Property Origin As PointF
      Get
        ' The group origin is the top-left of the visible members' box passed through
        ' CalcOriginToViewPosition; a group with no members gives PointF.Empty.
        Return OriginGruppo()
      End Get
      Set(ByVal Value As PointF)
        ' Every member moves by the same delta, so their relative layout is kept; moving the group
        ' origin from (10, 10) to (15, 30) adds (5, 20) to each.
        Dim ptOrigin As PointF = OriginGruppo()
        Dim sDelta As SizeF = New SizeF(Value.X - ptOrigin.X, Value.Y - ptOrigin.Y)

        With _Figures
          For I As Integer = 0 To .Count - 1
            With .Item(I)
              .Origin += sDelta
            End With
          Next
        End With
      End Set
    End Property

    Public Overrides Property Center As PointF
      Get
        With R_box()
          Return New PointF(.X + (.Width / 2),
                            .Y + (.Height / 2))
        End With
      End Get
      Set(Value As PointF)
        ' The current centre comes from the box of visible members; an empty group gives (0, 0)
        ' and has nothing to move.
        Dim ptCenter As PointF = Center
        Dim sDelta As SizeF = New SizeF(Value.X - ptCenter.X, Value.Y - ptCenter.Y)

        With _Figures
          For I As Integer = 0 To .Count - 1
            With .Item(I)
              .Origin += sDelta
            End With
          Next
        End With
      End Set
    End Property

    Protected Function OriginGruppo() As PointF
      '
      ' determinia l"origine come upperleft
      '
      With _Figures
        If _Figures Is Nothing OrElse .Count = 0 Then Return PointF.Empty

        ' determiniamo in primo vertice
        With R_box()
          Return CalcOriginToViewPosition(.Location)
        End With

      End With
    End Function

    Public Overrides ReadOnly Property UpperLeft As PointF
      Get
        Return UpperLeftGruppo()
      End Get
    End Property

    Protected Function UpperLeftGruppo() As PointF
      '
      ' determinia l"origine come upperleft
      '
      With _Figures
        If _Figures Is Nothing OrElse .Count = 0 Then Return PointF.Empty
        '
        ' determiniamo in primo vertice
        ' determiniamo il valore della X massimo e minimo di ogni figura
        '
        Dim ptSx As PointF = _Figures(0).UpperLeft
        ' The X and Y minima are taken separately and include hidden members, so the result can be
        ' a point no member has; (5, 40) and (20, 10) give (5, 10).
        Dim ptMinim As PointF
        For ptx As Integer = 1 To _Figures.Count - 1
          ptMinim = _Figures(ptx).UpperLeft
          If ptMinim.X < ptSx.X Then
            ptSx.X = ptMinim.X
          End If
          If ptMinim.Y < ptSx.Y Then ptSx.Y = ptMinim.Y
        Next
        Return ptSx
      End With
    End Function
    ''' <summary>
    ''' bound della figura
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Property Bounds As RectangleF
      Get
        ' ottiene il rettangolo racchiudente
        Return R_box()
      End Get
      Set(Value As RectangleF)
        ' ridimensiona le figure
        If _Figures Is Nothing Then Return
        With _Figures

          Dim rBox As RectangleF = R_box()
          Dim bSz As SizeF = rBox.Size
          ' The scale factors are the ratio of new to current size. If the current box has zero
          ' width or height, the Single division gives infinity or NaN rather than throwing.
          Dim nScale As Single = Value.Width / bSz.Width
          Dim nScaleH As Single = Value.Height / bSz.Height
          '
          ' ridimensiona le figure proporzionalmente
          '
          For I As Integer = 0 To .Count - 1
            With .Item(I)
              Dim sAnchor As PointF = .Origin
              ' Origins are scaled about the box corner and moved to the requested location: with
              ' factor 2 and both corners at (0, 0) an origin of (10, 5) becomes (20, 10).
              .Origin = New PointF(Value.X + (sAnchor.X - rBox.X) * nScale, Value.Y + (sAnchor.Y - rBox.Y) * nScaleH)
              Dim lsize As SizeF = .Dimensions
              .Dimensions = New SizeF(lsize.Width * nScale, lsize.Height * nScaleH)
            End With
          Next
        End With
      End Set
    End Property

#End Region

#Region " Private "
    ''' <summary>
    ''' ottiene il rettangolo racchiudente
    ''' </summary>
    ''' <returns></returns>
    Protected Function R_box() As RectangleF
      With _Figures
        If _Figures Is Nothing Then Return Rectangle.Empty
        '
        ' determiniamo in primo vertice
        ' determiniamo il valore della X massimo e minimo di ogni figura
        '
        Dim StartIndex As Integer = 0
        Dim rMaster As RectangleF = Nothing
        For I As Integer = 0 To _Figures.Count - 1
          With .Item(I)
            If .Visible = False Then Continue For
            Dim rMinim As RectangleF = .Bounds

            If rMinim.IsEmpty Then
              Continue For
            End If

            rMaster = rMinim
            Dim Stindex As Integer = I
            StartIndex = Stindex + 1

            Exit For
          End With
        Next

        ' With no usable figure the box is empty, which callers see as zero size at (0, 0).
        If rMaster.IsEmpty Then Return Rectangle.Empty

        For Je As Integer = StartIndex To _Figures.Count - 1
          With .Item(Je)
            If .Visible = False Then Continue For
            Dim rMin As RectangleF = .Bounds

            If rMin.IsEmpty Then
              Continue For
            End If
            rMaster = RectangleF.Union(rMaster, rMin)
          End With
        Next

        Return rMaster
      End With
    End Function
    ''' <summary>
    ''' ottiene il rettangolo racchiudente
    ''' </summary>
    ''' <returns></returns>
    Protected Function R_boxImg() As RectangleF
      With _Figures
        If _Figures Is Nothing Then Return Rectangle.Empty
        '
        ' determiniamo in primo vertice
        ' determiniamo il valore della X massimo e minimo di ogni figura
        '
        Dim StartIndex As Integer = 0
        Dim rMaster As RectangleF = Nothing
        For I As Integer = 0 To _Figures.Count - 1
          With .Item(I)
            Dim rMinim As RectangleF = New RectangleF(Point.Truncate(.UpperLeft), .Dimensions)

            If rMinim.IsEmpty Then
              Continue For
            End If

            rMaster = rMinim
            StartIndex = I + 1

            Exit For
          End With
        Next

        If rMaster.IsEmpty Then Return Rectangle.Empty

        For Je As Integer = StartIndex To _Figures.Count - 1
          With .Item(Je)
            Dim rMin As RectangleF = New RectangleF(Point.Truncate(.UpperLeft), .Dimensions)

            If rMin.IsEmpty Then
              Continue For
            End If
            rMaster = RectangleF.Union(rMaster, rMin)
          End With
        Next

        Return rMaster
      End With
    End Function
#End Region

  End Class

#End Region


End Class
