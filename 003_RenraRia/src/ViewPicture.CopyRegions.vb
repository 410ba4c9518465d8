Imports System.Text

Imports RenraRia.Localization

Imports RenraRia.Picture.XMP

Imports INI

Partial Public Class ViewPicture
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies figures drawn on the shown image to the clipboard as INI text, with one handler per
    ''' copy variant and a pair of GetAll overloads that flatten group figures into a plain list.
    ''' Each handler puts the clicked menu item on the copy button, exits quietly if there is no
    ''' image or no figure, builds an in-memory INI profile, writes the image width and height, and
    ''' appends one numbered block of keys for each figure it accepts. The variants differ only in
    ''' which figures they accept and where each figure's geometry comes from. The clipboard is
    ''' replaced only when at least one block was written. A separate pair of methods switches the
    ''' wait cursor from any thread by running the change on the form's thread.
    ''' </summary>
    Private Sub tsbCopyCircle(ByVal sender As Object, ByVal e As EventArgs)

        ' The clicked menu item and its image are put on the copy button before any check, so they
        ' change even when nothing is copied afterwards.
        Me.tsbCopy.Tag = sender
        Me.tsbCopy.Image = CType(sender, ToolStripMenuItem).Image

        Dim ShownImage As Drawing.Image = Me.ImageView.Image
        If (ShownImage Is Nothing) Then
            ' Without a shown image there is nothing to copy; the image size read further down
            ' also depends on it.
            Exit Sub
        End If

        ' Groups are flattened, so figures nested in groups at any depth are checked like
        ' top-level ones, in depth-first order.
        Dim Items As List(Of WPImage.FigureItem) = GetAll(Me.ImageView.Figures)
        Dim FigureCount As Integer = Items.Count
        If (FigureCount = 0) Then
            Exit Sub
        End If

        ' The profile lives only in memory; SaveToMemory serializes it at the end, and nothing
        ' here writes it to a file.
        Dim Profile As New INI.FileBase()
        Profile.SectionAdd(qi.gdo(2757), True)

        ' All keys below go, through the With block, into the section returned by this indexer.
        With Profile(qi.gdo(2756), True)

            Dim ImageSize As Drawing.Size = Me.ImageView.Image.Size

            ' Width and height of the image are written once, ahead of the numbered entries.
            .Key(qi.gdo(2755)) = ImageSize.Width
            .Key(qi.gdo(2754)) = ImageSize.Height

            ' EntryNumber counts written entries, not visited figures, so entry keys stay gapless;
            ' for example the figures [named shape, focus region, face region] give entries 0 and
            ' 1.
            Dim EntryNumber As Integer = 0
            For Each f As WPImage.FigureItem In Items

                ' The prefix is built from the current count before the figure is checked; when
                ' the figure is skipped, the same prefix is built again for the next one.
                Dim KeyPrefix As String = qi.gdo(2753) & EntryNumber.ToString() & qi.gdo("(")
                ' The name test comes first, so a region figure that carries this name is written
                ' as a plain shape, without its region data.
                If (f.Name = qi.gdo(2751)) Then

                    .Key(KeyPrefix & qi.gdo(2750)) = qi.gdo(2749)
                    .Key(KeyPrefix & qi.gdo(",Ź")) = f.Origin.X
                    .Key(KeyPrefix & qi.gdo(",Ÿ")) = f.Origin.Y
                    ' A circle is stored with a single size value, its width; every other shape
                    ' stores width and height.
                    If TypeOf f Is WPImage.CircleFigure Then
                        .Key(KeyPrefix & qi.gdo(2746)) = CInt(f.Dimensions.Width)
                    Else
                        .Key(KeyPrefix & qi.gdo(2746)) = CInt(f.Dimensions.Width)
                        .Key(KeyPrefix & qi.gdo(2745)) = CInt(f.Dimensions.Height)
                    End If

                ElseIf (TypeOf f Is ViewPicture.MWGFigureItem) Then

                    Dim MWGFigure As ViewPicture.MWGFigureItem = CType(f, ViewPicture.MWGFigureItem)
                    ' Focus regions are left out; all other region types are copied.
                    If (MWGFigure.Region.Type <> RenraRia.Picture.XMP.MWGRegionType.Focus) Then

                        .Key(KeyPrefix & qi.gdo(2744)) = MWGFigure.Name
                        ' Position and size come from the parent figure of the region item, not
                        ' from the region item itself.
                        Dim Frame As WPImage.FigureItem = MWGFigure.ParentFigure

                        .Key(KeyPrefix & qi.gdo(",Ź")) = CInt(Frame.Origin.X)
                        .Key(KeyPrefix & qi.gdo(",Ÿ")) = CInt(Frame.Origin.Y)
                        If (Frame.GetType() Is GetType(WPImage.CircleFigure)) Then
                            .Key(KeyPrefix & qi.gdo(2746)) = CInt(Frame.Dimensions.Width)
                        Else
                            .Key(KeyPrefix & qi.gdo(2746)) = CInt(Frame.Dimensions.Width)
                            .Key(KeyPrefix & qi.gdo(2745)) = CInt(Frame.Dimensions.Height)
                        End If
                        Frame = Nothing

                        .Key(KeyPrefix & qi.gdo(2743)) = MWGFigure.Region.Type.ToString()
                        If (Not String.IsNullOrWhiteSpace(MWGFigure.Region.Name)) Then
                            .Key(KeyPrefix & qi.gdo("+ŊɢͯѤ")) = MWGFigure.Region.Name
                        End If
                        If (Not String.IsNullOrWhiteSpace(MWGFigure.Region.Title)) Then
                            .Key(KeyPrefix & qi.gdo(2741)) = MWGFigure.Region.Title
                        End If

                        If (Not String.IsNullOrWhiteSpace(MWGFigure.Region.BarCodeValue)) Then
                            .Key(KeyPrefix & qi.gdo(2740)) = MWGFigure.Region.BarCodeValue
                        End If

                        If (Not String.IsNullOrWhiteSpace(MWGFigure.Region.Description)) Then
                            ' The description is stored as Base64 of its UTF-8 bytes, so line
                            ' breaks, '=' signs and non-ASCII text fit into one INI value; for
                            ' example "Ä" (bytes C3 84) becomes "w4Q=".
                            .Key(KeyPrefix & qi.gdo(2739)) = System.Convert.ToBase64String(Encoding.UTF8.GetBytes(MWGFigure.Region.Description))
                        End If

                        ' Extensions are written only when their text form is not blank, encoded
                        ' the same way as the description.
                        If (Not MWGFigure.Region Is Nothing) Then
                            If (Not MWGFigure.Region.Extensions Is Nothing) Then
                                If (Not String.IsNullOrWhiteSpace(MWGFigure.Region.Extensions.ToString())) Then
                                    .Key(KeyPrefix & qi.gdo(2738)) = System.Convert.ToBase64String(Encoding.UTF8.GetBytes(MWGFigure.Region.Extensions.ToString()))
                                End If
                            End If
                        End If

                        MWGFigure = Nothing
                    Else
                        Continue For
                    End If

                Else
                    Continue For
                End If

                ' Reached only by figures that wrote a block, because every other path leaves
                ' through Continue For.
                EntryNumber += 1
            Next
            ' With no accepted figure the method returns here and the clipboard keeps its previous
            ' content.
            If (EntryNumber = 0) Then
                Exit Sub
            End If

            ' SaveToMemory turns the whole profile, sections and keys, into one string, which
            ' replaces the clipboard text.
            Windows.Forms.Clipboard.SetText(Profile.SaveToMemory())
        End With

        Profile = Nothing
    End Sub

    ''' <summary>
    ''' Returns the non-group figures of a collection, expanding each group through the
    ''' single-figure overload; the recursive call with i resolves to that overload because i is
    ''' typed as FigureItem.
    ''' </summary>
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
    ''' <summary>
    ''' Flattens one figure: a group yields its leaf figures recursively in child order, any other
    ''' figure yields itself, and Nothing yields an empty list.
    ''' </summary>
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

            ' A missing figure, such as no selection, comes back as an empty list, which makes the
            ' calling handler exit before building a profile.
            If (Not Figure Is Nothing) Then
                Items.Add(Figure)
            End If
        End If

        Return Items
    End Function

    Private Sub tsbCopyCircleInRegion(ByVal sender As Object, ByVal e As EventArgs)

        Me.tsbCopy.Tag = sender

        Me.tsbCopy.Image = CType(sender, ToolStripMenuItem).Image

        Dim ShownImage As Drawing.Image = Me.ImageView.Image
        If (ShownImage Is Nothing) Then
            Exit Sub
        End If

        ' Only the selected figure, and its nested members if it is a group, are considered here,
        ' not every figure on the image.
        Dim Items As List(Of WPImage.FigureItem) = GetAll(Me.ImageView.SelectedFigure)
        Dim FigureCount As Integer = Items.Count
        If (FigureCount = 0) Then
            Exit Sub
        End If

        Dim Profile As New INI.FileBase()
        Profile.SectionAdd(qi.gdo(2737), True)

        With Profile(qi.gdo(2736), True)

            Dim ImageSize As Drawing.Size = Me.ImageView.Image.Size

            .Key(qi.gdo(2735)) = ImageSize.Width
            .Key(qi.gdo(2734)) = ImageSize.Height

            Dim EntryNumber As Integer = 0
            For Each f As WPImage.FigureItem In Items

                Dim KeyPrefix As String = qi.gdo(2733) & EntryNumber.ToString() & qi.gdo("(")
                If (f.Name = qi.gdo(2731)) Then

                    .Key(KeyPrefix & qi.gdo(2730)) = qi.gdo(2729)
                    .Key(KeyPrefix & qi.gdo(",Ź")) = f.Origin.X
                    .Key(KeyPrefix & qi.gdo(",Ÿ")) = f.Origin.Y
                    If TypeOf f Is WPImage.CircleFigure Then
                        .Key(KeyPrefix & qi.gdo(2726)) = CInt(f.Dimensions.Width)
                    Else
                        .Key(KeyPrefix & qi.gdo(2726)) = CInt(f.Dimensions.Width)
                        .Key(KeyPrefix & qi.gdo(2725)) = CInt(f.Dimensions.Height)
                    End If

                ElseIf (TypeOf f Is ViewPicture.MWGFigureItem) Then

                    ' Region items themselves are skipped in this variant; region data is reached
                    ' instead from ordinary figures through _GetMWGFigure below.
                    Continue For

                Else

                    ' Figures for which _GetMWGFigure returns Nothing are skipped and do not
                    ' advance the entry count.
                    Dim MWGFigure As MWGFigureItem = _GetMWGFigure(f)
                    If (MWGFigure Is Nothing) Then
                        Continue For
                    End If

                    .Key(KeyPrefix & qi.gdo(2724)) = MWGFigure.Name

                    ' Unlike the other variants, the geometry written for the region comes from
                    ' the figure f itself.
                    Dim Frame As WPImage.FigureItem = f
                    .Key(KeyPrefix & qi.gdo(",Ź")) = CInt(Frame.Origin.X)
                    .Key(KeyPrefix & qi.gdo(",Ÿ")) = CInt(Frame.Origin.Y)
                    If (Frame.GetType() Is GetType(WPImage.CircleFigure)) Then
                        .Key(KeyPrefix & qi.gdo(2726)) = CInt(Frame.Dimensions.Width)
                    Else
                        .Key(KeyPrefix & qi.gdo(2726)) = CInt(Frame.Dimensions.Width)
                        .Key(KeyPrefix & qi.gdo(2725)) = CInt(Frame.Dimensions.Height)
                    End If
                    Frame = Nothing

                    .Key(KeyPrefix & qi.gdo(2723)) = MWGFigure.Region.Type.ToString()
                    If (Not String.IsNullOrWhiteSpace(MWGFigure.Region.Name)) Then
                        .Key(KeyPrefix & qi.gdo("+ŊɢͯѤ")) = MWGFigure.Region.Name
                    End If
                    If (Not String.IsNullOrWhiteSpace(MWGFigure.Region.Title)) Then
                        .Key(KeyPrefix & qi.gdo(2721)) = MWGFigure.Region.Title
                    End If

                    If (Not String.IsNullOrWhiteSpace(MWGFigure.Region.BarCodeValue)) Then
                        .Key(KeyPrefix & qi.gdo(2720)) = MWGFigure.Region.BarCodeValue
                    End If

                    If (Not String.IsNullOrWhiteSpace(MWGFigure.Region.Description)) Then
                        .Key(KeyPrefix & qi.gdo(2719)) = System.Convert.ToBase64String(Encoding.UTF8.GetBytes(MWGFigure.Region.Description))
                    End If

                    If (Not MWGFigure.Region Is Nothing) Then
                        If (Not MWGFigure.Region.Extensions Is Nothing) Then
                            If (Not String.IsNullOrWhiteSpace(MWGFigure.Region.Extensions.ToString())) Then
                                .Key(KeyPrefix & qi.gdo(2718)) = System.Convert.ToBase64String(Encoding.UTF8.GetBytes(MWGFigure.Region.Extensions.ToString()))
                            End If
                        End If
                    End If

                    MWGFigure = Nothing

                End If

                EntryNumber += 1
            Next
            If (EntryNumber = 0) Then
                Exit Sub
            End If

            ' As in the other variants, the clipboard is only set after at least one entry was
            ' written.
            Windows.Forms.Clipboard.SetText(Profile.SaveToMemory())

        End With

        Profile = Nothing

    End Sub

    Private Sub tsbCopyPersonDisplayName_Click(ByVal sender As Object, ByVal e As EventArgs)

        Me.tsbCopy.Tag = sender
        Me.tsbCopy.Image = CType(sender, ToolStripMenuItem).Image

        Dim ShownImage As Drawing.Image = Me.ImageView.Image
        If (ShownImage Is Nothing) Then
            Exit Sub
        End If

        Dim Items As List(Of WPImage.FigureItem) = GetAll(Me.ImageView.Figures)
        Dim FigureCount As Integer = Items.Count
        If (FigureCount = 0) Then
            Exit Sub
        End If

        Dim Profile As New INI.FileBase()
        Profile.SectionAdd(qi.gdo(2710), True)

        With Profile(qi.gdo(2709), True)

            Dim ImageSize As Drawing.Size = Me.ImageView.Image.Size

            .Key(qi.gdo(2708)) = ImageSize.Width
            .Key(qi.gdo(2707)) = ImageSize.Height

            Dim EntryNumber As Integer = 0
            For Each f As WPImage.FigureItem In Items

                Dim KeyPrefix As String = qi.gdo(2706) & EntryNumber.ToString() & qi.gdo("(")
                ' Only region items are considered; any other figure passes the loop without
                ' writing keys or advancing the count.
                If (TypeOf f Is ViewPicture.MWGFigureItem) Then

                    Dim MWGFigure As ViewPicture.MWGFigureItem = CType(f, ViewPicture.MWGFigureItem)
                    ' Only face regions are copied, and unlike the all-figures variant no barcode
                    ' value is written.
                    If (MWGFigure.Region.Type = RenraRia.Picture.XMP.MWGRegionType.Face) Then

                        .Key(KeyPrefix & qi.gdo(2744)) = MWGFigure.Name

                        Dim Frame As WPImage.FigureItem = MWGFigure.ParentFigure
                        .Key(KeyPrefix & qi.gdo(",Ź")) = CInt(Frame.Origin.X)
                        .Key(KeyPrefix & qi.gdo(",Ÿ")) = CInt(Frame.Origin.Y)

                        If (Frame.GetType() Is GetType(WPImage.CircleFigure)) Then
                            .Key(KeyPrefix & qi.gdo(2746)) = CInt(Frame.Dimensions.Width)
                        Else
                            .Key(KeyPrefix & qi.gdo(2746)) = CInt(Frame.Dimensions.Width)
                            .Key(KeyPrefix & qi.gdo(2745)) = CInt(Frame.Dimensions.Height)
                        End If
                        Frame = Nothing

                        .Key(KeyPrefix & qi.gdo(2743)) = MWGFigure.Region.Type.ToString()
                        If (Not String.IsNullOrWhiteSpace(MWGFigure.Region.Name)) Then
                            .Key(KeyPrefix & qi.gdo("+ŊɢͯѤ")) = MWGFigure.Region.Name
                        End If
                        If (Not String.IsNullOrWhiteSpace(MWGFigure.Region.Title)) Then
                            .Key(KeyPrefix & qi.gdo(2741)) = MWGFigure.Region.Title
                        End If

                        If (Not String.IsNullOrWhiteSpace(MWGFigure.Region.Description)) Then
                            .Key(KeyPrefix & qi.gdo(2739)) = System.Convert.ToBase64String(Encoding.UTF8.GetBytes(MWGFigure.Region.Description))
                        End If

                        If (Not MWGFigure.Region Is Nothing) Then
                            If (Not MWGFigure.Region.Extensions Is Nothing) Then
                                If (Not String.IsNullOrWhiteSpace(MWGFigure.Region.Extensions.ToString())) Then
                                    .Key(KeyPrefix & qi.gdo(2738)) = System.Convert.ToBase64String(Encoding.UTF8.GetBytes(MWGFigure.Region.Extensions.ToString()))
                                End If
                            End If
                        End If

                        MWGFigure = Nothing
                        ' The count rises inside the face branch, so figures of other types keep
                        ' the numbering gapless without needing Continue For.
                        EntryNumber += 1
                    End If

                End If

            Next
            If (EntryNumber = 0) Then
                Exit Sub
            End If

            Windows.Forms.Clipboard.SetText(Profile.SaveToMemory())

        End With

        Profile = Nothing
    End Sub
    Private Sub tsbCopyPetOrAnimal_Click(ByVal sender As Object, ByVal e As EventArgs)

        Me.tsbCopy.Tag = sender
        Me.tsbCopy.Image = CType(sender, ToolStripMenuItem).Image

        Dim ShownImage As Drawing.Image = Me.ImageView.Image
        If (ShownImage Is Nothing) Then
            Exit Sub
        End If

        Dim Items As List(Of WPImage.FigureItem) = GetAll(Me.ImageView.Figures)
        Dim FigureCount As Integer = Items.Count
        If (FigureCount = 0) Then
            Exit Sub
        End If

        Dim Profile As New INI.FileBase()
        Profile.SectionAdd(qi.gdo(2703), True)

        With Profile(qi.gdo(2702), True)

            Dim ImageSize As Drawing.Size = Me.ImageView.Image.Size

            .Key(qi.gdo(2701)) = ImageSize.Width
            .Key(qi.gdo(2700)) = ImageSize.Height

            Dim EntryNumber As Integer = 0
            For Each f As WPImage.FigureItem In Items

                Dim KeyPrefix As String = qi.gdo(2699) & EntryNumber.ToString() & qi.gdo("(")
                If (TypeOf f Is ViewPicture.MWGFigureItem) Then

                    Dim MWGFigure As ViewPicture.MWGFigureItem = CType(f, ViewPicture.MWGFigureItem)
                    ' Same steps as the face variant, but only pet regions are accepted.
                    If (MWGFigure.Region.Type = RenraRia.Picture.XMP.MWGRegionType.Pet) Then

                        .Key(KeyPrefix & qi.gdo(2744)) = MWGFigure.Name

                        Dim Frame As WPImage.FigureItem = MWGFigure.ParentFigure
                        .Key(KeyPrefix & qi.gdo(",Ź")) = CInt(Frame.Origin.X)
                        .Key(KeyPrefix & qi.gdo(",Ÿ")) = CInt(Frame.Origin.Y)

                        If (Frame.GetType() Is GetType(WPImage.CircleFigure)) Then
                            .Key(KeyPrefix & qi.gdo(2746)) = CInt(Frame.Dimensions.Width)
                        Else
                            .Key(KeyPrefix & qi.gdo(2746)) = CInt(Frame.Dimensions.Width)
                            .Key(KeyPrefix & qi.gdo(2745)) = CInt(Frame.Dimensions.Height)
                        End If
                        Frame = Nothing

                        .Key(KeyPrefix & qi.gdo(2743)) = MWGFigure.Region.Type.ToString()
                        If (Not String.IsNullOrWhiteSpace(MWGFigure.Region.Name)) Then
                            .Key(KeyPrefix & qi.gdo("+ŊɢͯѤ")) = MWGFigure.Region.Name
                        End If
                        If (Not String.IsNullOrWhiteSpace(MWGFigure.Region.Title)) Then
                            .Key(KeyPrefix & qi.gdo(2741)) = MWGFigure.Region.Title
                        End If

                        If (Not String.IsNullOrWhiteSpace(MWGFigure.Region.Description)) Then
                            .Key(KeyPrefix & qi.gdo(2739)) = System.Convert.ToBase64String(Encoding.UTF8.GetBytes(MWGFigure.Region.Description))
                        End If

                        If (Not MWGFigure.Region Is Nothing) Then
                            If (Not MWGFigure.Region.Extensions Is Nothing) Then
                                If (Not String.IsNullOrWhiteSpace(MWGFigure.Region.Extensions.ToString())) Then
                                    .Key(KeyPrefix & qi.gdo(2738)) = System.Convert.ToBase64String(Encoding.UTF8.GetBytes(MWGFigure.Region.Extensions.ToString()))
                                End If
                            End If
                        End If

                        MWGFigure = Nothing
                        EntryNumber += 1
                    End If

                End If

            Next
            If (EntryNumber = 0) Then
                Exit Sub
            End If

            Windows.Forms.Clipboard.SetText(Profile.SaveToMemory())

        End With

        Profile = Nothing

    End Sub

    ''' <summary>
    ''' Can be called from any thread: once the form has a window handle, the change runs
    ''' synchronously on the form's thread through Invoke; before that the work is done directly on
    ''' the calling thread.
    ''' </summary>
    Public Sub ThreadSaveUseWaitCursor(ByVal value As Boolean)

        If (Me.IsHandleCreated = True) Then

            ' Any exception raised by Invoke, for example when the form is already disposed, is
            ' caught and ignored, so the caller never receives it.
            Try
                Me.Invoke(New Action(Of Boolean)(AddressOf Do_ThreadSaveUseWaitCursor), New Object() {value})
            Catch

            End Try

        Else
            Do_ThreadSaveUseWaitCursor(value)
        End If

    End Sub

    ''' <summary>
    ''' Runs on the form's thread when called through ThreadSaveUseWaitCursor.
    ''' </summary>
    Private Sub Do_ThreadSaveUseWaitCursor(ByVal value As Boolean)

        Const WM_SETCURSOR As Integer = &H20

        ' Setting UseWaitCursor changes which cursor the form uses, but the shown cursor is
        ' normally refreshed only on the next WM_SETCURSOR, so the message is sent right away.
        Me.UseWaitCursor = value
        ' The message goes to the form's own window; lParam 1 places the client-area hit-test code
        ' (HTCLIENT) in its low word, so the window picks its client-area cursor, now the wait
        ' cursor or the normal one.
        SendMessage(Me.Handle, WM_SETCURSOR, Me.Handle.ToInt32(), 1)

    End Sub

End Class
