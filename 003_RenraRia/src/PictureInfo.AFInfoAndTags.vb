Option Strict On
Option Explicit On
Option Infer Off

Imports System.Text
Imports RenraRia.Picture
Imports RenraRia.Picture.Tiff
Imports RenraRia.Picture.XMP
Imports RenraRia.Picture.JPEG
Imports RenraRia.Localization
Imports INI
Imports RenraRia.Initialization

Partial Public Class PictureInfo
    Inherits UserControl
    Implements ILocalizationResource, Initable

    '
    '
    Private Function DrawAFInfoOnXMP(ByVal bmp As Bitmap) As Boolean
        ' The GoTo jumps into the side-car block, so an embedded XMP packet and a side-car file
        ' both run the same drawing code. When neither exists, the function returns False.
        If _Picture.HasXMP Then GoTo DO_XMP
        If _Picture.HasXMPSideCar Then
DO_XMP:

            ' Regions are exported from the XMP database. Only Face-type regions whose AF data is
            ' active or preferred are kept. An empty result returns False, so DrawAFInfoOnExif
            ' falls back to the Exif AF data.
            Dim mmData As XMP_MWG_ExportRegions
            With _Picture.XMPDocument
                mmData = New XMP_MWG_ExportRegions(.DataBase)
            End With
            Dim rgns As MWGRegion() = mmData.Export
            Dim AFRegions As New List(Of AFData)
            For f As Integer = 0 To rgns.Length - 1
                With rgns(f)
                    If .Type = MWGRegionType.Face AndAlso (.Data.Active OrElse .Data.Preference) Then
                        AFRegions.Add(.Data)
                    End If
                End With
            Next
            If AFRegions.Count = 0 Then Return False


            Dim p As Boolean
            ' v is the bitmap aspect ratio, rounded to two places for the check. For example,
            ' 4000x3000 gives 1.333, which rounds to 1.33 and sets p.
            Dim v As Double = (CDbl(bmp.Width) / bmp.Height)
            If Math.Round(v, 2) = 1.33 OrElse Math.Round(v, 2) = 0.75 Then p = True

            Dim Ratio As Double
            Dim bmpSize As New Size(bmp.Width, bmp.Height)
            ' The sensor ratio is taken from the first region's PictureSize only, and is used to
            ' choose the offset axis for every region.
            With AFRegions(0).PictureSize
                Ratio = CDbl(.Width) / .Height
            End With
            ' Each marker is a 5x5 square whose corner sits 2 pixels up and left of the AF centre.
            ' A centre at (100,50) gives the rectangle (98,48,5,5).
            Dim rctF As New Rectangle(0, 0, 5, 5)
            Dim TopBottomWhiteSpace As Integer

            Using g As Graphics = Graphics.FromImage(bmp)
                ' The orientation tag decides the transform. Normal images are scaled directly,
                ' with the whitespace offset on Y when both sensor and bitmap are landscape, and
                ' on X otherwise. Rotate90 and Rotate270 rotate the AF data before scaling.
                ' Mirrored and 180-degree orientations draw nothing but still return True.
                Select Case _Picture.Orientation()
                    Case TiffOrientation.None, TiffOrientation.Normal
                        If Ratio > 1 AndAlso v > 1 Then
                            Dim r As Integer
                            ' >> 1 halves the size difference, giving the margin on one side of a
                            ' centred image.
                            TopBottomWhiteSpace = (bmp.Height - bmpSize.Height) >> 1
                            For r = 0 To AFRegions.Count - 1
                                Dim AF As AFData = AFRegions(r).Scale(bmpSize)
                                ' Active points are drawn green, and preferred but inactive points
                                ' maroon. Regions that are neither were already filtered out
                                ' above.
                                If AF.Active Then
                                    rctF.X = AF.AFCenter.X - 2
                                    rctF.Y = AF.AFCenter.Y - 2 + TopBottomWhiteSpace
                                    g.DrawRectangle(New Pen(Color.LimeGreen, 2), rctF)
                                ElseIf AF.Preference Then
                                    rctF.X = AF.AFCenter.X - 2
                                    rctF.Y = AF.AFCenter.Y - 2 + TopBottomWhiteSpace
                                    g.DrawRectangle(New Pen(Color.Maroon, 2), rctF)
                                End If
                            Next
                        Else
                            Dim l As Integer
                            TopBottomWhiteSpace = (bmp.Width - bmpSize.Width) >> 1
                            For l = 0 To AFRegions.Count - 1
                                Dim AF As AFData = AFRegions(l).Scale(bmpSize)
                                If AF.Active Then
                                    rctF.X = AF.AFCenter.X - 2 + TopBottomWhiteSpace
                                    rctF.Y = AF.AFCenter.Y - 2
                                    g.DrawRectangle(New Pen(Color.LimeGreen, 2), rctF)
                                ElseIf AF.Preference Then
                                    rctF.X = AF.AFCenter.X - 2 + TopBottomWhiteSpace
                                    rctF.Y = AF.AFCenter.Y - 2
                                    g.DrawRectangle(New Pen(Color.Maroon, 2), rctF)
                                End If
                            Next
                        End If
                    ' Rotated images turn the region by 90 degrees before scaling it to the bitmap
                    ' size. Active points are drawn lime and preferred points orange-red.
                    Case TiffOrientation.Rotate90
                        Dim n As Integer
                        For n = 0 To AFRegions.Count - 1
                            Dim AF As AFData = AFRegions(n).Rotate(RotateDegrees.Rotate_90).Scale(bmpSize)
                            If AF.Active Then
                                rctF.X = AF.AFCenter.X - 2 + TopBottomWhiteSpace
                                rctF.Y = AF.AFCenter.Y - 2
                                g.DrawRectangle(New Pen(Color.Lime, 2), rctF)
                            ElseIf AF.Preference Then
                                rctF.X = AF.AFCenter.X - 2
                                rctF.Y = AF.AFCenter.Y - 2 + TopBottomWhiteSpace
                                g.DrawRectangle(New Pen(Color.OrangeRed, 2), rctF)
                            End If
                        Next
                    Case TiffOrientation.Rotate270
                        Dim m As Integer
                        For m = 0 To AFRegions.Count - 1
                            Dim AF As AFData = AFRegions(m).Rotate(RotateDegrees.Rotate_270).Scale(bmpSize)
                            If AF.Active Then
                                rctF.X = AF.AFCenter.X - 2
                                rctF.Y = AF.AFCenter.Y - 2 + TopBottomWhiteSpace
                                g.DrawRectangle(New Pen(Color.Lime, 2), rctF)
                            ElseIf AF.Preference Then
                                rctF.X = AF.AFCenter.X - 2
                                rctF.Y = AF.AFCenter.Y - 2 + TopBottomWhiteSpace
                                g.DrawRectangle(New Pen(Color.OrangeRed, 2), rctF)
                            End If
                        Next
                    Case TiffOrientation.MirrorHorizontal
                        'Not currently supported
                    Case TiffOrientation.Rotate180
                        'Not currently supported
                    Case TiffOrientation.MirrorVertical
                        'Not currently supported
                    Case TiffOrientation.MirrorHorizontalRotate270
                        'Not currently supported
                    Case TiffOrientation.MirrorHorizontalRotate90
                        'Not currently supported
                End Select
            End Using
            ' Returning True tells DrawAFInfoOnExif that the XMP regions were drawn, so the Exif
            ' data is not used.
            btnAFShow.Text = ""
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Tries the XMP regions first. Otherwise it reads AF points from the Exif data, decides a
    ''' vertical flip from the camera entry in the property file, scales the points to the bitmap
    ''' and draws markers on it. The same bitmap instance is always returned, drawn on in place.
    ''' </summary>
    Private Function DrawAFInfoOnExif(ByVal bmp As Bitmap) As Bitmap
        If DrawAFInfoOnXMP(bmp) Then Return bmp
        If _Picture.HasExif() Then
            Dim AspectRatio As Double
            Dim p As Boolean
            Dim hFlip As AFData.eFlip
            Dim r As Boolean = False
            ' The Camera section is created if missing. The key "Make/Model" is then looked up
            ' through KeyExt, and a True result (r) makes every AF point flipped on Y.
            With AppFunctions.PropertyFile()
                If Not .SectionExists("Camera") Then .SectionAdd("Camera", True)
                Dim n As String
                With .Item("Camera", True)
                    n = Nothing
                    Dim ifdtag As IFDTag
                    Dim ifd As IFD = _Tiff.Page(0UI)
                    ifdtag = ifd.Tag(ExifTag.Make)
                    If ifdtag IsNot Nothing Then
                        ' NUL padding is trimmed from Make and Model, which are joined with "/".
                        ' The replace step runs only when both tags exist: it turns any inner NUL
                        ' into a degree sign and removes form feed and vertical tab. For example,
                        ' Make "ABC\0" and Model "X1\0" give the key "ABC/X1".
                        n = CStr(ifdtag.Value).Trim(ControlChars.NullChar)
                        ifdtag = ifd.Tag(ExifTag.Model)
                        If ifdtag IsNot Nothing Then
                            n &= "/" & CStr(ifdtag.Value).Trim(ControlChars.NullChar)
                            n = n.Replace(ControlChars.NullChar, "°"c).Replace(ChrW(&HC), "").Replace(ChrW(&HB), "") & ""
                        End If
                    End If
                    If Not String.IsNullOrEmpty(n) Then r = .KeyExt(n, False)
                End With
            End With
            ' Without AF points the bitmap is returned unchanged.
            Dim AFRegions As AFData() = _Picture.ExifObject.GetAFData
            If AFRegions.Length = 0 Then Return bmp
            AspectRatio = CDbl(bmp.Width) / bmp.Height
            If Math.Round(AspectRatio, 2) = 1.33 OrElse Math.Round(AspectRatio, 2) = 0.75 Then p = True
            Dim Ratio As Double
            Dim Width As Integer
            Dim bmpSize As Size
            With AFRegions(0).PictureSize
                Ratio = CDbl(.Width) / .Height
            End With
            ' The scale size uses the longest bitmap side as its width, and the height comes from
            ' the sensor ratio. A 400x600 bitmap with a 6000x4000 sensor (ratio 1.5) gives
            ' 600x400, which the portrait branch below swaps to 400x600.
            Width = Math.Max(bmp.Width, bmp.Height)
            bmpSize = New Size(Width, CInt(Width / Ratio))
            Dim rctF As New Rectangle(0, 0, 5, 5)

            hFlip = AFData.eFlip.None
            If r Then hFlip = AFData.eFlip.FlipY

            Dim topBottomWhitespace As Integer
            Using g As Graphics = Graphics.FromImage(bmp)
                ' For a portrait bitmap the scale size is made portrait, and the centring margin
                ' is applied horizontally.
                If bmp.Height > bmp.Width Then
                    If bmpSize.Width > bmpSize.Height Then
                        bmpSize = New Size(bmpSize.Height, bmpSize.Width)
                    End If
                    topBottomWhitespace = (bmp.Width - bmpSize.Width) >> 1
                    Select Case _Picture.Orientation()
                        Case TiffOrientation.None, TiffOrientation.Normal
                            Dim i As Integer
                            For i = 0 To AFRegions.GetUpperBound(0)
                                ' Normal orientation on a portrait bitmap does not say which way
                                ' the camera was turned. Both the 90 and 270 degree rotations are
                                ' therefore computed. If they land on the same centre, a solid
                                ' square is drawn. Otherwise dotted ellipses mark both candidates:
                                ' lime and yellow for active points, orange-red and orange for
                                ' preferred points.
                                Dim AF1 As AFData = AFRegions(i).Rotate(RotateDegrees.Rotate_90).Flip(hFlip)
                                Dim Center1 As AFData = AF1.Scale(bmpSize)
                                Dim AF2 As AFData = AFRegions(i).Rotate(RotateDegrees.Rotate_270).Flip(hFlip)
                                Dim Center2 As AFData = AF2.Scale(bmpSize)
                                If Center1.Active Then
                                    rctF.X = Center1.AFCenter.X - 2 + topBottomWhitespace
                                    rctF.Y = Center1.AFCenter.Y - 2
                                    Dim ActivePen As New Pen(Color.Lime, 2)
                                    If Center1.AFCenter = Center2.AFCenter Then
                                        g.DrawRectangle(ActivePen, rctF)
                                    Else
                                        ActivePen.DashStyle = Drawing2D.DashStyle.Dot
                                        g.DrawEllipse(ActivePen, rctF)
                                        ActivePen.Color = Color.Yellow
                                        rctF.X = Center2.AFCenter.X - 2 + topBottomWhitespace
                                        rctF.Y = Center2.AFCenter.Y - 2
                                        g.DrawEllipse(ActivePen, rctF)
                                    End If
                                    ActivePen.Dispose()
                                ElseIf Center1.Preference Then
                                    rctF.X = Center1.AFCenter.X - 2 + topBottomWhitespace
                                    rctF.Y = Center1.AFCenter.Y - 2
                                    Dim PreferencePen As New Pen(Color.OrangeRed, 2)
                                    If Center1.AFCenter = Center2.AFCenter Then
                                        g.DrawRectangle(PreferencePen, rctF)
                                    Else
                                        PreferencePen.DashStyle = Drawing2D.DashStyle.Dot
                                        g.DrawEllipse(PreferencePen, rctF)
                                        PreferencePen.Color = Color.Orange
                                        rctF.X = Center2.AFCenter.X - 2 + topBottomWhitespace
                                        rctF.Y = Center2.AFCenter.Y - 2
                                        g.DrawEllipse(PreferencePen, rctF)
                                    End If
                                    PreferencePen.Dispose()
                                End If
                            Next
                        ' Known rotations use a single transform. Active points get the horizontal
                        ' margin, while preferred points get it on Y.
                        Case TiffOrientation.Rotate90
                            Dim i As Integer
                            For i = 0 To AFRegions.GetUpperBound(0)
                                Dim AF As AFData = AFRegions(i).Rotate(RotateDegrees.Rotate_90).Flip(hFlip).Scale(bmpSize)
                                If AF.Active Then
                                    rctF.X = AF.AFCenter.X - 2 + topBottomWhitespace
                                    rctF.Y = AF.AFCenter.Y - 2
                                    g.DrawRectangle(New Pen(Color.Lime, 2), rctF)
                                ElseIf AF.Preference Then
                                    rctF.X = AF.AFCenter.X - 2
                                    rctF.Y = AF.AFCenter.Y - 2 + topBottomWhitespace
                                    g.DrawRectangle(New Pen(Color.OrangeRed, 2), rctF)
                                End If
                            Next
                        Case TiffOrientation.Rotate270
                            Dim i As Integer
                            For i = 0 To AFRegions.GetUpperBound(0)
                                Dim AF As AFData = AFRegions(i).Rotate(RotateDegrees.Rotate_270).Flip(hFlip).Scale(bmpSize)
                                If AF.Active Then
                                    rctF.X = AF.AFCenter.X - 2
                                    rctF.Y = AF.AFCenter.Y - 2 + topBottomWhitespace
                                    g.DrawRectangle(New Pen(Color.Lime, 2), rctF)
                                ElseIf AF.Preference Then
                                    rctF.X = AF.AFCenter.X - 2
                                    rctF.Y = AF.AFCenter.Y - 2 + topBottomWhitespace
                                    g.DrawRectangle(New Pen(Color.OrangeRed, 2), rctF)
                                End If
                            Next
                        Case TiffOrientation.MirrorHorizontal
                            'Not currently supported
                        Case TiffOrientation.Rotate180
                            'Not currently supported
                        Case TiffOrientation.MirrorVertical
                            'Not currently supported
                        Case TiffOrientation.MirrorHorizontalRotate270
                            'Not currently supported
                        Case TiffOrientation.MirrorHorizontalRotate90
                            'Not currently supported
                    End Select
                Else
                    ' For a landscape or square bitmap the scale size is made landscape. The
                    ' margin is vertical and no rotation is applied. Active points are drawn lime
                    ' and preferred points red.
                    If bmpSize.Width < bmpSize.Height Then
                        bmpSize = New Size(bmpSize.Height, bmpSize.Width)
                    End If
                    topBottomWhitespace = (bmp.Height - bmpSize.Height) >> 1
                    Dim i As Integer
                    For i = 0 To AFRegions.GetUpperBound(0)
                        Dim AF As AFData = AFRegions(i).Scale(bmpSize)
                        If AF.Active Then
                            rctF.X = AF.AFCenter.X - 2
                            rctF.Y = AF.AFCenter.Y - 2 + topBottomWhitespace

                            g.DrawRectangle(New Pen(Color.Lime, 2), rctF)
                        ElseIf AF.Preference Then
                            rctF.X = AF.AFCenter.X - 2
                            rctF.Y = AF.AFCenter.Y - 2 + topBottomWhitespace
                            g.DrawRectangle(New Pen(Color.Red, 2), rctF)
                        End If
                    Next
                End If
            End Using
        End If
        ' The button text is cleared also when the picture has no Exif. In that case the bitmap is
        ' returned as it came.
        btnAFShow.Text = ""
        Return bmp
    End Function
    '
    Public Property Dirty As Boolean
        Set(value As Boolean)
            ' Each assignment of True while _XMPOnly is set rebuilds the XMP database from the
            ' current Tiff data: the old content is deleted, then reimported. This happens even if
            ' the flag is already True. IsDirty is raised only on a change from False to True.
            If value AndAlso _XMPOnly Then
                Dim mm As Document = _Picture.XMPDocument
                Dim mmc As New ConvertFromTiff(_Tiff, mm.DataBase)
                mmc.Delete(True)
                mmc.Import(False, True, False)
            End If
            If _Dirty <> value Then
                _Dirty = value
                If value Then RaiseEvent IsDirty()
            End If
        End Set
        Get
            Return _Dirty
        End Get
    End Property
    '
    Public Shared Function ReadSequences() As EscapeSequence()
        ' Each key named "EscSeq.<name>" in the Camera section yields one EscapeSequence. Without
        ' a property file or a Camera section, the result is an empty array.
        Dim pf As FileBase = AppFunctions.PropertyFile()
        If pf Is Nothing Then Return {}
        With pf
            If .SectionExists("Camera") Then
                With .Item("Camera", True)
                    Dim KeyFound As Key() = .KeyFind("EscSeq.*", False)
                    Dim KeyItems As Key()
                    Dim i As Integer
                    ' With no matching keys, c is -1 and rv(-1) declares an empty array, so the
                    ' loop is skipped.
                    Dim c As Integer = KeyFound.GetUpperBound(0)
                    Dim rv(c) As EscapeSequence
                    If c >= 0 Then
                        For i = 0 To c
                            ' The name after the prefix is used as a pattern. The first three keys
                            ' found supply the constructor arguments in reverse order (items 2, 1,
                            ' 0). A missing key or a failed conversion leaves that array slot as
                            ' Nothing.
                            KeyItems = .KeyFind(Replace(KeyFound(i).Name, "EscSeq.", ""), False)
                            Try
                                rv(i) = New EscapeSequence(CStr(KeyItems(2).Value), CStr(KeyItems(1).Value), CInt(KeyItems(0).Value), CombineSequence(KeyFound(i).Value))
                            Catch
                                'Unable to combine sequence
                            End Try
                        Next
                    End If
                    Return rv
                End With
            End If
        End With
        Return {}
    End Function
    '
    Public Shared Function CombineSequence(Seq As String) As String

        Dim ss As String
        If Seq.Length = 0 Then Return ""

        Dim sq As String() = Split(Seq, "-")
        Dim s As String()

        Try
            With New StringBuilder
                .Append(Chr(&H1B))
                Dim i As Integer
                For i = 0 To sq.GetUpperBound(0)
                    s = Split(sq(i), ".")
                    .Append(Chr(CInt(Val(s(0)) * &H10 + Val(s(1)))))
                Next
                ss = .ToString
            End With
        Catch ex As Exception
            ss = ""
        End Try

        Return ss

    End Function
    '
    Private Sub ReplaceTags(dgv As DataGridView, tif As Tiff, iptcData As IPTC, fileName As String)
        Dim rw As DataGridViewRow
        Dim cell As DataGridViewCell
        With dgv
            Try
                .SuspendLayout()
                ' Without a file name, every row is hidden and ValueItems tags are marked
                ' invisible, so no old values stay on screen.
                If String.IsNullOrEmpty(fileName) Then
                    'No file -> Hide all values
                    For Each rw In dgv.Rows
                        If TypeOf rw.Cells(0).Tag Is ValueItems Then
                            CType(rw.Cells(0).Tag, ValueItems).Visible = False
                        End If
                        rw.Visible = False
                    Next
                Else
                    Dim FirstHeader As DataGridViewRow = Nothing
                    Dim HeaderRow As HeaderItems
                    Dim ValueRow As ValueItems
                    Dim Value As String
                    Dim vv As Boolean = False
                    ' Value rows before the first header have no header to collapse them, so they
                    ' use Visible = True.
                    Dim Visible As Boolean = True
                    For Each rw In dgv.Rows
                        cell = rw.Cells(0)
                        ValueRow = TryCast(cell.Tag, ValueItems)
                        If ValueRow IsNot Nothing Then
                            With rw.Cells(1)
                                ' ValueRow.Visible records only whether a value exists. rw.Visible
                                ' additionally depends on whether the owning header is open.
                                Value = ReplaceTagVars(ValueRow.Variable, tif, iptcData, fileName, False)
                                ValueRow.Value = Value
                                .Value = Value
                                If String.IsNullOrEmpty(Value) Then
                                    ValueRow.Visible = False
                                    rw.Visible = False
                                Else
                                    vv = True
                                    ValueRow.Visible = True
                                    rw.Visible = Visible
                                End If
                            End With
                        Else
                            HeaderRow = TryCast(cell.Tag, HeaderItems)
                            If HeaderRow IsNot Nothing Then
                                ' The previous header's visibility is settled when the next header
                                ' starts, and the last header is settled after the loop. vv and
                                ' Visible are then reset for the new group.
                                If FirstHeader IsNot Nothing Then FirstHeader.Visible = vv
                                FirstHeader = rw
                                vv = False
                                Visible = HeaderRow.Open
                            End If
                        End If
                    Next
                    If FirstHeader IsNot Nothing Then FirstHeader.Visible = vv
                End If
            Catch ex As Exception
            Finally
                .ResumeLayout()
            End Try
        End With
    End Sub
End Class
