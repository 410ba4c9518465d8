Imports System.Text

Imports RenraRia.Localization

Imports RenraRia.Picture.XMP

Imports INI

Partial Public Class ViewPicture
    Inherits System.Windows.Forms.Form

    Private Sub tsbCopyCircle(ByVal sender As Object, ByVal e As EventArgs)

        Me.tsbCopy.Tag = sender
        Me.tsbCopy.Image = CType(sender, ToolStripMenuItem).Image

        Dim x As Drawing.Image = Me.ImageView.Image
        If (x Is Nothing) Then
            Exit Sub
        End If

        Dim Items As List(Of WPImage.FigureItem) = GetAll(Me.ImageView.Figures)
        Dim y As Integer = Items.Count
        If (y = 0) Then
            Exit Sub
        End If

        Dim Profile As New INI.FileBase()
        Profile.SectionAdd(qi.gdo(2757), True)

        With Profile(qi.gdo(2756), True)

            Dim z As Drawing.Size = Me.ImageView.Image.Size

            .Key(qi.gdo(2755)) = z.Width
            .Key(qi.gdo(2754)) = z.Height

            Dim c As Integer = 0
            For Each f As WPImage.FigureItem In Items

                Dim g As String = qi.gdo(2753) & c.ToString() & qi.gdo("(")
                Dim h As Boolean = True
                If (f.Name = qi.gdo(2751)) = h Then

                    .Key(g & qi.gdo(2750)) = qi.gdo(2749)
                    .Key(g & qi.gdo(",Ź")) = f.Origin.X
                    .Key(g & qi.gdo(",Ÿ")) = f.Origin.Y
                    If TypeOf f Is WPImage.CircleFigure Then
                        .Key(g & qi.gdo(2746)) = CInt(f.Dimensions.Width)
                    Else
                        .Key(g & qi.gdo(2746)) = CInt(f.Dimensions.Width)
                        .Key(g & qi.gdo(2745)) = CInt(f.Dimensions.Height)
                    End If

                ElseIf (TypeOf f Is ViewPicture.MWGFigureItem) = h Then

                    Dim i As ViewPicture.MWGFigureItem = CType(f, ViewPicture.MWGFigureItem)
                    If (i.Region.Type <> RenraRia.Picture.XMP.MWGRegionType.Focus) Then

                        .Key(g & qi.gdo(2744)) = i.Name
                        Dim j As WPImage.FigureItem = i.ParentFigure

                        .Key(g & qi.gdo(",Ź")) = CInt(j.Origin.X)
                        .Key(g & qi.gdo(",Ÿ")) = CInt(j.Origin.Y)
                        If (j.GetType() Is GetType(WPImage.CircleFigure)) Then
                            .Key(g & qi.gdo(2746)) = CInt(j.Dimensions.Width)
                        Else
                            .Key(g & qi.gdo(2746)) = CInt(j.Dimensions.Width)
                            .Key(g & qi.gdo(2745)) = CInt(j.Dimensions.Height)
                        End If
                        j = Nothing

                        .Key(g & qi.gdo(2743)) = i.Region.Type.ToString()
                        If (Not String.IsNullOrWhiteSpace(i.Region.Name)) Then
                            .Key(g & qi.gdo("+ŊɢͯѤ")) = i.Region.Name
                        End If
                        If (Not String.IsNullOrWhiteSpace(i.Region.Title)) Then
                            .Key(g & qi.gdo(2741)) = i.Region.Title
                        End If

                        If (Not String.IsNullOrWhiteSpace(i.Region.BarCodeValue)) Then
                            .Key(g & qi.gdo(2740)) = i.Region.BarCodeValue
                        End If

                        If (Not String.IsNullOrWhiteSpace(i.Region.Description)) Then
                            .Key(g & qi.gdo(2739)) = System.Convert.ToBase64String(Encoding.UTF8.GetBytes(i.Region.Description))
                        End If

                        If (Not i.Region Is Nothing) Then
                            If (Not i.Region.Extensions Is Nothing) Then
                                If (Not String.IsNullOrWhiteSpace(i.Region.Extensions.ToString())) Then
                                    .Key(g & qi.gdo(2738)) = System.Convert.ToBase64String(Encoding.UTF8.GetBytes(i.Region.Extensions.ToString()))
                                End If
                            End If
                        End If

                        i = Nothing
                    Else
                        Continue For
                    End If

                Else
                    Continue For
                End If

                c += 1
            Next
            Dim w As Integer = c
            If (w = 0) Then
                Exit Sub
            End If

            Windows.Forms.Clipboard.SetText(Profile.SaveToMemory())
        End With

        Profile = Nothing
    End Sub

    Private Function GetAll(ByVal Figures As IEnumerable(Of WPImage.FigureItem)) As List(Of WPImage.FigureItem)

        Dim Items As New List(Of WPImage.FigureItem)
        For Each i As WPImage.FigureItem In Figures

            Dim j As WPImage.GroupFigure = TryCast(i, WPImage.GroupFigure)
            If (Not j Is Nothing) Then

                Items.AddRange(GetAll(i))

            Else
                Items.Add(i)
            End If
        Next

        Return Items
    End Function
    Private Function GetAll(ByVal Figure As WPImage.FigureItem) As List(Of WPImage.FigureItem)

        Dim Items As New List(Of WPImage.FigureItem)
        Dim GroupFigure As WPImage.GroupFigure = TryCast(Figure, WPImage.GroupFigure)
        If (Not GroupFigure Is Nothing) Then

            For Each i As WPImage.FigureItem In GroupFigure.Figures

                Dim j As WPImage.GroupFigure = TryCast(i, WPImage.GroupFigure)
                If (Not j Is Nothing) Then

                    Items.AddRange(GetAll(i))

                Else
                    Items.Add(i)
                End If
            Next
        Else

            If (Not Figure Is Nothing) Then
                Items.Add(Figure)
            End If
        End If

        Return Items
    End Function

    Private Sub tsbCopyCircleInRegion(ByVal sender As Object, ByVal e As EventArgs)

        Me.tsbCopy.Tag = sender

        Me.tsbCopy.Image = CType(sender, ToolStripMenuItem).Image

        Dim x As Drawing.Image = Me.ImageView.Image
        If (x Is Nothing) Then
            Exit Sub
        End If

        Dim Items As List(Of WPImage.FigureItem) = GetAll(Me.ImageView.SelectedFigure)
        Dim y As Integer = Items.Count
        If (y = 0) Then
            Exit Sub
        End If

        Dim Profile As New INI.FileBase()
        Profile.SectionAdd(qi.gdo(2737), True)

        With Profile(qi.gdo(2736), True)

            Dim z As Drawing.Size = Me.ImageView.Image.Size

            .Key(qi.gdo(2735)) = z.Width
            .Key(qi.gdo(2734)) = z.Height

            Dim c As Integer = 0
            For Each f As WPImage.FigureItem In Items

                Dim g As String = qi.gdo(2733) & c.ToString() & qi.gdo("(")
                Dim h As Boolean = True
                If (f.Name = qi.gdo(2731)) = h Then

                    .Key(g & qi.gdo(2730)) = qi.gdo(2729)
                    .Key(g & qi.gdo(",Ź")) = f.Origin.X
                    .Key(g & qi.gdo(",Ÿ")) = f.Origin.Y
                    If TypeOf f Is WPImage.CircleFigure Then
                        .Key(g & qi.gdo(2726)) = CInt(f.Dimensions.Width)
                    Else
                        .Key(g & qi.gdo(2726)) = CInt(f.Dimensions.Width)
                        .Key(g & qi.gdo(2725)) = CInt(f.Dimensions.Height)
                    End If

                ElseIf (TypeOf f Is ViewPicture.MWGFigureItem) = h Then

                    Continue For

                Else

                    Dim i As MWGFigureItem = _GetMWGFigure(f)
                    If (i Is Nothing) Then
                        Continue For
                    End If

                    .Key(g & qi.gdo(2724)) = i.Name

                    Dim j As WPImage.FigureItem = f
                    .Key(g & qi.gdo(",Ź")) = CInt(j.Origin.X)
                    .Key(g & qi.gdo(",Ÿ")) = CInt(j.Origin.Y)
                    If (j.GetType() Is GetType(WPImage.CircleFigure)) Then
                        .Key(g & qi.gdo(2726)) = CInt(j.Dimensions.Width)
                    Else
                        .Key(g & qi.gdo(2726)) = CInt(j.Dimensions.Width)
                        .Key(g & qi.gdo(2725)) = CInt(j.Dimensions.Height)
                    End If
                    j = Nothing

                    .Key(g & qi.gdo(2723)) = i.Region.Type.ToString()
                    If (Not String.IsNullOrWhiteSpace(i.Region.Name)) Then
                        .Key(g & qi.gdo("+ŊɢͯѤ")) = i.Region.Name
                    End If
                    If (Not String.IsNullOrWhiteSpace(i.Region.Title)) Then
                        .Key(g & qi.gdo(2721)) = i.Region.Title
                    End If

                    If (Not String.IsNullOrWhiteSpace(i.Region.BarCodeValue)) Then
                        .Key(g & qi.gdo(2720)) = i.Region.BarCodeValue
                    End If

                    If (Not String.IsNullOrWhiteSpace(i.Region.Description)) Then
                        .Key(g & qi.gdo(2719)) = System.Convert.ToBase64String(Encoding.UTF8.GetBytes(i.Region.Description))
                    End If

                    If (Not i.Region Is Nothing) Then
                        If (Not i.Region.Extensions Is Nothing) Then
                            If (Not String.IsNullOrWhiteSpace(i.Region.Extensions.ToString())) Then
                                .Key(g & qi.gdo(2718)) = System.Convert.ToBase64String(Encoding.UTF8.GetBytes(i.Region.Extensions.ToString()))
                            End If
                        End If
                    End If

                    i = Nothing

                End If

                c += 1
            Next
            Dim w As Integer = c
            If (w = 0) Then
                Exit Sub
            End If

            Windows.Forms.Clipboard.SetText(Profile.SaveToMemory())

        End With

        Profile = Nothing

    End Sub

    Private Sub tsbCopyPersonDisplayName_Click(ByVal sender As Object, ByVal e As EventArgs)

        Me.tsbCopy.Tag = sender
        Me.tsbCopy.Image = CType(sender, ToolStripMenuItem).Image

        Dim x As Drawing.Image = Me.ImageView.Image
        If (x Is Nothing) Then
            Exit Sub
        End If

        Dim Items As List(Of WPImage.FigureItem) = GetAll(Me.ImageView.Figures)
        Dim y As Integer = Items.Count
        If (y = 0) Then
            Exit Sub
        End If

        Dim Profile As New INI.FileBase()
        Profile.SectionAdd(qi.gdo(2710), True)

        With Profile(qi.gdo(2709), True)

            Dim z As Drawing.Size = Me.ImageView.Image.Size

            .Key(qi.gdo(2708)) = z.Width
            .Key(qi.gdo(2707)) = z.Height

            Dim c As Integer = 0
            For Each f As WPImage.FigureItem In Items

                Dim g As String = qi.gdo(2706) & c.ToString() & qi.gdo("(")
                Dim h As Boolean = True
                If (TypeOf f Is ViewPicture.MWGFigureItem) = h Then

                    Dim i As ViewPicture.MWGFigureItem = CType(f, ViewPicture.MWGFigureItem)
                    If (i.Region.Type = RenraRia.Picture.XMP.MWGRegionType.Face) Then

                        .Key(g & qi.gdo(2744)) = i.Name

                        Dim j As WPImage.FigureItem = i.ParentFigure
                        .Key(g & qi.gdo(",Ź")) = CInt(j.Origin.X)
                        .Key(g & qi.gdo(",Ÿ")) = CInt(j.Origin.Y)

                        If (j.GetType() Is GetType(WPImage.CircleFigure)) Then
                            .Key(g & qi.gdo(2746)) = CInt(j.Dimensions.Width)
                        Else
                            .Key(g & qi.gdo(2746)) = CInt(j.Dimensions.Width)
                            .Key(g & qi.gdo(2745)) = CInt(j.Dimensions.Height)
                        End If
                        j = Nothing

                        .Key(g & qi.gdo(2743)) = i.Region.Type.ToString()
                        If (Not String.IsNullOrWhiteSpace(i.Region.Name)) Then
                            .Key(g & qi.gdo("+ŊɢͯѤ")) = i.Region.Name
                        End If
                        If (Not String.IsNullOrWhiteSpace(i.Region.Title)) Then
                            .Key(g & qi.gdo(2741)) = i.Region.Title
                        End If

                        If (Not String.IsNullOrWhiteSpace(i.Region.Description)) Then
                            .Key(g & qi.gdo(2739)) = System.Convert.ToBase64String(Encoding.UTF8.GetBytes(i.Region.Description))
                        End If

                        If (Not i.Region Is Nothing) Then
                            If (Not i.Region.Extensions Is Nothing) Then
                                If (Not String.IsNullOrWhiteSpace(i.Region.Extensions.ToString())) Then
                                    .Key(g & qi.gdo(2738)) = System.Convert.ToBase64String(Encoding.UTF8.GetBytes(i.Region.Extensions.ToString()))
                                End If
                            End If
                        End If

                        i = Nothing
                        c += 1
                    End If

                End If

            Next
            Dim w As Integer = c
            If (w = 0) Then
                Exit Sub
            End If

            Windows.Forms.Clipboard.SetText(Profile.SaveToMemory())

        End With

        Profile = Nothing
    End Sub
    Private Sub tsbCopyPetOrAnimal_Click(ByVal sender As Object, ByVal e As EventArgs)

        Me.tsbCopy.Tag = sender
        Me.tsbCopy.Image = CType(sender, ToolStripMenuItem).Image

        Dim x As Drawing.Image = Me.ImageView.Image
        If (x Is Nothing) Then
            Exit Sub
        End If

        Dim Items As List(Of WPImage.FigureItem) = GetAll(Me.ImageView.Figures)
        Dim y As Integer = Items.Count
        If (y = 0) Then
            Exit Sub
        End If

        Dim Profile As New INI.FileBase()
        Profile.SectionAdd(qi.gdo(2703), True)

        With Profile(qi.gdo(2702), True)

            Dim z As Drawing.Size = Me.ImageView.Image.Size

            .Key(qi.gdo(2701)) = z.Width
            .Key(qi.gdo(2700)) = z.Height

            Dim c As Integer = 0
            For Each f As WPImage.FigureItem In Items

                Dim g As String = qi.gdo(2699) & c.ToString() & qi.gdo("(")
                Dim h As Boolean = True
                If (TypeOf f Is ViewPicture.MWGFigureItem) = h Then

                    Dim i As ViewPicture.MWGFigureItem = CType(f, ViewPicture.MWGFigureItem)
                    If (i.Region.Type = RenraRia.Picture.XMP.MWGRegionType.Pet) Then

                        .Key(g & qi.gdo(2744)) = i.Name

                        Dim j As WPImage.FigureItem = i.ParentFigure
                        .Key(g & qi.gdo(",Ź")) = CInt(j.Origin.X)
                        .Key(g & qi.gdo(",Ÿ")) = CInt(j.Origin.Y)

                        If (j.GetType() Is GetType(WPImage.CircleFigure)) Then
                            .Key(g & qi.gdo(2746)) = CInt(j.Dimensions.Width)
                        Else
                            .Key(g & qi.gdo(2746)) = CInt(j.Dimensions.Width)
                            .Key(g & qi.gdo(2745)) = CInt(j.Dimensions.Height)
                        End If
                        j = Nothing

                        .Key(g & qi.gdo(2743)) = i.Region.Type.ToString()
                        If (Not String.IsNullOrWhiteSpace(i.Region.Name)) Then
                            .Key(g & qi.gdo("+ŊɢͯѤ")) = i.Region.Name
                        End If
                        If (Not String.IsNullOrWhiteSpace(i.Region.Title)) Then
                            .Key(g & qi.gdo(2741)) = i.Region.Title
                        End If

                        If (Not String.IsNullOrWhiteSpace(i.Region.Description)) Then
                            .Key(g & qi.gdo(2739)) = System.Convert.ToBase64String(Encoding.UTF8.GetBytes(i.Region.Description))
                        End If

                        If (Not i.Region Is Nothing) Then
                            If (Not i.Region.Extensions Is Nothing) Then
                                If (Not String.IsNullOrWhiteSpace(i.Region.Extensions.ToString())) Then
                                    .Key(g & qi.gdo(2738)) = System.Convert.ToBase64String(Encoding.UTF8.GetBytes(i.Region.Extensions.ToString()))
                                End If
                            End If
                        End If

                        i = Nothing
                        c += 1
                    End If

                End If

            Next
            Dim w As Integer = c
            If (w = 0) Then
                Exit Sub
            End If

            Windows.Forms.Clipboard.SetText(Profile.SaveToMemory())

        End With

        Profile = Nothing

    End Sub

    Public Sub ThreadSaveUseWaitCursor(ByVal value As Boolean)

        If (Me.IsHandleCreated = True) Then

            Try
                Me.Invoke(New Action(Of Boolean)(AddressOf Do_ThreadSaveUseWaitCursor), New Object() {value})
            Catch

            End Try

        Else
            Do_ThreadSaveUseWaitCursor(value)
        End If

    End Sub

    Private Sub Do_ThreadSaveUseWaitCursor(ByVal value As Boolean)

        Const WM_SETCURSOR As Integer = &H20

        Me.UseWaitCursor = value
        SendMessage(Me.Handle, WM_SETCURSOR, Me.Handle.ToInt32(), 1)

    End Sub

End Class
