' Finds faces in bitmaps with an Accord Haar object detector built on the shared face cascade.
' Detect shrinks the image so its longest side is at most ImageMaxSideLength, runs the detector,
' scales the boxes back to the source size and can pass them through EleminateDuplettes. The
' detector's minimum window and suppression come from ImageMaxSideLength and FaceFactorMinSize, so
' the constructors, the SerializeString setter and the setters of those two properties recompute
' them. The SerializeString setter replaces the whole detector, so detector settings made earlier
' through the pass-through properties are lost.
Imports Accord.Vision.Detection

Namespace RenraRia.Picture.FaceDetection

    Public Class FaceDetection

        ''' <summary>
        ''' Shared cascade, so every instance builds its detector from the same cascade object.
        ''' </summary>
        Private Shared _Cascade As Accord.Vision.Detection.HaarCascade = New Accord.Vision.Detection.Cascades.FaceHaarCascade
        Private _Detector As HaarObjectDetector
        Private _ImageMaxSideLength As Integer = 256
        ''' <summary>
        ''' Divisor of ImageMaxSideLength that gives the detector's minimum window edge, e.g. 256 \
        ''' 16 = 16 pixels.
        ''' </summary>
        Private _FaceFactorMinSize As Integer = 16
        ''' <summary>
        ''' When True, Detect merges overlapping boxes through EleminateDuplettes before returning
        ''' them.
        ''' </summary>
        Protected _FilterDublettes As Boolean = False

        Public Sub New(Optional ImageMaxSideLength As Integer = 256, Optional FaceFactorMinSize As Integer = 16, Optional UseParallelProcessing As Boolean = True)

            _ImageMaxSideLength = ImageMaxSideLength
            _FaceFactorMinSize = FaceFactorMinSize
            ' Integer division sets the smallest search window; a FaceFactorMinSize of zero throws
            ' DivideByZeroException here.
            _Detector = New Accord.Vision.Detection.HaarObjectDetector(_Cascade, ImageMaxSideLength \ FaceFactorMinSize)
            _Detector.ScalingFactor = 1.5F
            ' Suppression grows with the working image size: round(256 / 86) = round(2.98) = 3.
            _Detector.Suppression = system.math.round(_ImageMaxSideLength / 86, 0)
            _Detector.UseParallelProcessing = UseParallelProcessing
            _Detector.SearchMode = ObjectDetectorSearchMode.NoOverlap
            _Detector.ScalingMode = ObjectDetectorScalingMode.SmallerToGreater

        End Sub

        ''' <summary>
        ''' Delegates to the SerializeString setter; with Nothing or an empty string that setter
        ''' builds a default detector from the field initializers (256 and 16, parallel on).
        ''' </summary>
        Public Sub New(Serialize As String)

            SerializeString = Serialize

        End Sub

        ''' <summary>
        ''' Merges overlapping boxes into one averaged box per group and returns unmatched boxes
        ''' unchanged; an empty array gives an empty result.
        ''' </summary>
        Public Function EleminateDuplettes(ByVal Boxes() As Rectangle) As Rectangle()
            ' Share of a box's own area that the intersection must cover before a partial overlap
            ' counts as a duplicate.
            Static overlapThreshold As Double = 0.5
            Dim sumWidth As Integer, sumHeight As Integer, sumCenterX As Integer, sumCenterY As Integer
            Dim areas As Integer()
            Dim handled As Boolean()
            Dim result As List(Of Rectangle)
            Dim areaIndex As Integer, outer As Integer
            Dim groupAreas As List(Of Integer)
            Dim group As List(Of Rectangle)
            Dim inner As Integer
            Dim intersection As Rectangle
            Dim intersectionArea As Integer
            Dim shareOuter As Double, shareInner As Double
            Dim areaCounts As List(Of Integer())
            Dim matchCount As Integer
            Dim averageArea As Double
            Dim bestIndex As Integer, bestCount As Integer
            Dim areaSum As Long
            Dim found As Boolean
            Dim area As Integer, groupIndex As Integer, countIndex As Integer, candidateIndex As Integer, memberIndex As Integer

            result = New List(Of Rectangle)
            ReDim handled(Boxes.GetUpperBound(0)), areas(Boxes.GetUpperBound(0))
            For areaIndex = 0 To Boxes.GetUpperBound(0)
                areas(areaIndex) = Boxes(areaIndex).Width * Boxes(areaIndex).Height
            Next
            ' Each not-yet-handled box starts a group; every box put into a group is marked
            ' handled so it never starts one itself.
            For outer = 0 To Boxes.GetUpperBound(0)
                If handled(outer) Then Continue For
                group = New List(Of Rectangle) : groupAreas = New List(Of Integer)
                For inner = outer + 1 To Boxes.GetUpperBound(0)
                    If handled(inner) Then Continue For
                    ' Touching boxes can give an empty intersection even when IntersectsWith is
                    ' True, so both checks are kept.
                    If Not Boxes(outer).IntersectsWith(Boxes(inner)) Then Continue For
                    intersection = Rectangle.Intersect(Boxes(outer), Boxes(inner))
                    If intersection.IsEmpty Then Continue For
                    ' On full containment the enclosing box is added to the group, whichever of
                    ' the pair it is, and both are marked handled.
                    If intersection = Boxes(outer) Then
                        group.Add(Boxes(inner)) : groupAreas.Add(areas(inner)) : handled(outer) = True : handled(inner) = True
                    ElseIf intersection = Boxes(inner) Then
                        If Not handled(outer) Then : group.Add(Boxes(outer)) : groupAreas.Add(areas(outer)) : End If
                        handled(outer) = True : handled(inner) = True
                    Else
                        ' On partial overlap each share is the intersection over that box's own
                        ' area, so the smaller box has the larger share and is the one added;
                        ' equal shares add both.
                        intersectionArea = intersection.Width * intersection.Height
                        shareOuter = intersectionArea / areas(outer) : shareInner = intersectionArea / areas(inner)
                        If shareOuter >= overlapThreshold AndAlso shareOuter >= shareInner Then
                            If shareOuter = shareInner Then
                                If Not handled(outer) Then : group.Add(Boxes(outer)) : groupAreas.Add(areas(outer)) : End If
                                If Not handled(inner) Then : group.Add(Boxes(inner)) : groupAreas.Add(areas(inner)) : End If
                                handled(outer) = True : handled(inner) = True
                            ElseIf shareOuter > shareInner Then
                                If Not handled(outer) Then : group.Add(Boxes(outer)) : groupAreas.Add(areas(outer)) : End If
                                handled(outer) = True : handled(inner) = True
                            End If
                        ElseIf shareInner >= overlapThreshold AndAlso shareInner >= shareOuter Then
                            If Not handled(inner) Then : group.Add(Boxes(inner)) : groupAreas.Add(areas(inner)) : End If
                            handled(outer) = True : handled(inner) = True
                        End If
                    End If
                Next
                ' An empty group means this box matched nothing and is kept as it is.
                Select Case group.Count
                    Case 0
                        If Not handled(outer) Then : result.Add(Boxes(outer)) : End If
                    Case Else
                        ' Builds {area, count} pairs so the most frequent exact area among the
                        ' group members can be chosen.
                        areaCounts = New List(Of Integer())
                        areaSum = 0 : For groupIndex = 0 To group.Count - 1
                            area = groupAreas(groupIndex) : found = False
                            areaSum += area
                            For countIndex = 0 To areaCounts.Count - 1
                                If areaCounts(countIndex)(0) = area Then found = True : areaCounts(countIndex)(1) += 1
                            Next
                            If Not found Then areaCounts.Add(New Integer() {area, 1})
                        Next
                        ' The search runs from the last pair backwards and only replaces on a
                        ' strictly larger count, so ties go to the area seen last; areas [100,
                        ' 144] pick 144, [100, 144, 100] pick 100.
                        averageArea = areaSum / groupAreas.Count : bestIndex = areaCounts.Count - 1
                        bestCount = areaCounts(bestIndex)(1)
                        For candidateIndex = areaCounts.Count - 2 To 0 Step -1
                            If areaCounts(candidateIndex)(1) > bestCount Then
                                bestIndex = candidateIndex : bestCount = areaCounts(bestIndex)(1)
                            End If
                        Next
                        ' Only members with the chosen area are averaged: their widths, heights
                        ' and integer centers (X + Width >> 1) are summed.
                        matchCount = 0 : For memberIndex = 0 To group.Count - 1
                            If groupAreas(memberIndex) = areaCounts(bestIndex)(0) Then
                                If matchCount = 0 Then
                                    With group(memberIndex)
                                        sumWidth = .Width : sumHeight = .Height
                                        sumCenterX = .X + (sumWidth >> 1)
                                        sumCenterY = .Y + (sumHeight >> 1)
                                    End With
                                    matchCount = 1
                                Else
                                    With group(memberIndex)
                                        sumWidth += .Width : sumHeight += .Height
                                        sumCenterX += .X + (.Width >> 1)
                                        sumCenterY += .Y + (.Height >> 1)
                                    End With
                                    matchCount += 1
                                End If
                            End If
                        Next
                        sumWidth \= matchCount : sumHeight \= matchCount
                        ' Two 20x20 boxes at (10,10) and (12,12) have centers 20 and 22, mean 21;
                        ' x = 21 - 10 = 11, giving (11,11,21,21) after the +1 on each side.
                        result.Add(New Rectangle(sumCenterX \ matchCount - (sumWidth >> 1), sumCenterY \ matchCount - (sumHeight >> 1), sumWidth + 1, sumHeight + 1))
                End Select
            Next
            Return result.ToArray()
        End Function

        Public Property SerializeString As String
            Get
                ' Fields are joined with "-" in the order: side length, search mode, scaling mode,
                ' factor, filter flag.
                Return _ImageMaxSideLength.ToString & "-" & _Detector.SearchMode.ToString & "-" & _Detector.ScalingMode.ToString & "-" & _FaceFactorMinSize & "-" & _FilterDublettes
            End Get
            Set(value As String)
                ' Uses the current field values and always turns parallel processing on, unlike
                ' the parsing path below.
                If String.IsNullOrEmpty(value) Then
                    Me._Detector = New HaarObjectDetector(_Cascade, _ImageMaxSideLength \ _FaceFactorMinSize)
                    _Detector.ScalingFactor = 1.5F
                    _Detector.Suppression = Math.Round(_ImageMaxSideLength / 86, 0)
                    _Detector.UseParallelProcessing = True
                    _Detector.SearchMode = ObjectDetectorSearchMode.NoOverlap
                    _Detector.ScalingMode = ObjectDetectorScalingMode.SmallerToGreater
                    Exit Property
                End If

                ' At least four comma-separated tokens are needed, otherwise indexing throws; each
                ' unparsable field falls back to its default.
                Dim Tokens As String() = value.Split(","c)
                If Not Integer.TryParse(Tokens(0), _ImageMaxSideLength) Then _ImageMaxSideLength = 256

                Dim _SearchMode As ObjectDetectorSearchMode
                If Not [Enum].TryParse(Tokens(1), _SearchMode) Then _SearchMode = ObjectDetectorSearchMode.NoOverlap

                Dim _ScalingMode As ObjectDetectorScalingMode
                If Not [Enum].TryParse(Tokens(2), _ScalingMode) Then _ScalingMode = ObjectDetectorScalingMode.SmallerToGreater

                If Not Integer.TryParse(Tokens(3), _FaceFactorMinSize) Then _FaceFactorMinSize = 16

                Dim _UseParallelProcessing As Boolean
                ' A missing fifth token leaves parallel processing False, the Boolean default.
                If Tokens.Length > 4 Then Boolean.TryParse(Tokens(4), _UseParallelProcessing)

                ' A missing sixth token keeps the current filter flag.
                If Tokens.Length > 5 Then Boolean.TryParse(Tokens(5), _FilterDublettes)

                ' A parsed factor of zero throws DivideByZeroException here, since only parse
                ' failure is replaced by 16.
                Me._Detector = New HaarObjectDetector(_Cascade, _ImageMaxSideLength \ _FaceFactorMinSize)
                _Detector.ScalingFactor = 1.5F
                _Detector.Suppression = math.round(_ImageMaxSideLength / 86,0)
                _Detector.UseParallelProcessing = _UseParallelProcessing
                _Detector.SearchMode = _SearchMode
                _Detector.ScalingMode = _ScalingMode
            End Set
        End Property

        ''' <summary>
        ''' Writes straight to the detector, but a later ImageMaxSideLength set or SerializeString
        ''' set overwrites it.
        ''' </summary>
        Public Property Supression As Integer
            Get
                Return _Detector.Suppression
            End Get
            Set(value As Integer)
                _Detector.Suppression = value
            End Set
        End Property

        Public Property FaceFactorMinSize As Integer
            Get
                Return _FaceFactorMinSize
            End Get
            Set(value As Integer)
                ' Zero and negative values are ignored, which keeps the division below from
                ' failing.
                If value <= 0 Then Exit Property
                _FaceFactorMinSize = value
                ' E.g. side length 256 and factor 32 give an 8x8 minimum window, replacing any
                ' MinSize set directly.
                _Detector.MinSize = New Size(_ImageMaxSideLength \ _FaceFactorMinSize, _ImageMaxSideLength \ _FaceFactorMinSize)
            End Set
        End Property

        Public Property MinSize As Size
            Get
                Return _Detector.MinSize
            End Get
            Set(value As Size)
                ' Overwritten whenever FaceFactorMinSize or ImageMaxSideLength is set.
                _Detector.MinSize = value
            End Set
        End Property

        Public Property MaxSize As Size
            Get
                Return _Detector.MaxSize
            End Get
            Set(value As Size)
                _Detector.MaxSize = value
            End Set
        End Property

        Public Property UseParllelProcessing As Boolean
            Get
                Return _Detector.UseParallelProcessing
            End Get
            Set(value As Boolean)
                _Detector.UseParallelProcessing = value
            End Set
        End Property

        ''' <summary>
        ''' Read by Detect after each detection, so changing it affects the next call only.
        ''' </summary>
        Public Property FilterResults As Boolean
            Get
                Return _FilterDublettes
            End Get
            Set(value As Boolean)
                _FilterDublettes = value
            End Set
        End Property

        Public Property ImageMaxSideLength As Integer
            Get
                Return _ImageMaxSideLength
            End Get
            Set(value As Integer)
                ' Values of 10 or less are ignored and leave both derived detector settings
                ' unchanged.
                If value <= 10 Then Exit Property
                _ImageMaxSideLength = value
                ' E.g. 512 with factor 16 gives a 32x32 minimum window and suppression round(512 /
                ' 86) = 6.
                _Detector.MinSize = New Size(_ImageMaxSideLength \ _FaceFactorMinSize, _ImageMaxSideLength \ _FaceFactorMinSize)
                _Detector.Suppression = math.round(_ImageMaxSideLength / 86,0)
            End Set
        End Property

        Public Property ScalingMode As ObjectDetectorScalingMode
            Get
                Return _Detector.ScalingMode
            End Get
            Set(value As ObjectDetectorScalingMode)
                _Detector.ScalingMode = value
            End Set
        End Property

        Public Property SearchMode As ObjectDetectorSearchMode
            Get
                Return _Detector.SearchMode
            End Get
            Set(value As ObjectDetectorSearchMode)
                _Detector.SearchMode = value
            End Set
        End Property

        ''' <summary>
        ''' Sucht Gesichter: das Bild wird auf ImageMaxSideLength (längste Seite) verkleinert, die
        ''' gefundenen Rechtecke in Bildkoordinaten zurückgegeben; mit FilterResults ohne Dubletten.
        ''' </summary>
        Public Function Detect(ByVal Image As Bitmap) As Rectangle()
            ' Factor is the longest side over the working size, clamped to 1 so small images are
            ' not enlarged; 1024x768 at 256 gives factor 4 and a 256x192 working bitmap.
            If Image Is Nothing Then Return {}
            Dim Factor As Double = Math.Max(Image.Width, Image.Height) / _ImageMaxSideLength
            If Factor < 1 Then Factor = 1
            Dim Found As Rectangle()
            ' Math.Max keeps each side at least 1 pixel for extreme aspect ratios; the working
            ' bitmap is disposed right after detection.
            Using Small As New Bitmap(Image, Math.Max(1, CInt(Image.Width / Factor)), Math.Max(1, CInt(Image.Height / Factor)))
                Found = _Detector.ProcessFrame(Small)
            End Using
            For i As Integer = 0 To Found.GetUpperBound(0)
                Found(i) = New Rectangle(CInt(Found(i).X * Factor), CInt(Found(i).Y * Factor), CInt(Found(i).Width * Factor), CInt(Found(i).Height * Factor))
            Next
            ' Filtering runs after scaling, so overlap and area tests use full-image coordinates.
            If _FilterDublettes Then Found = EleminateDuplettes(Found)
            Return Found
        End Function

    End Class

End Namespace
