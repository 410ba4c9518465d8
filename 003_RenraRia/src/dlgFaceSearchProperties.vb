' Edits face-search parameters and keeps named favourites as keys of an INI section. On load, the
' section's named keys fill the favourites list, the search and scaling lists are filled from the
' Accord detector enums, and defaults are applied. Each favourite is one comma-joined value (image
' size, search mode name, scaling mode name, divisor, multiprocessor flag, filter flag), and
' selecting a favourite splits it back into the controls. A status label shows the image size
' divided by the divisor.
Imports Accord.Vision.Detection

Public Class dlgFaceSearchProperties
    ''' <summary>
    ''' Favourites are added to and deleted from this section directly, so edits go straight into
    ''' the section the caller passed in.
    ''' </summary>
    Protected _Section As INI.Section
    ' Control
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="Section">INI.Section</param>
    Public Sub New(Section As INI.Section)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _Section = Section
    End Sub
    ''' <summary>
    ''' Load
    ''' </summary>
    ''' <param name="e">EventArgs</param>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        Dim k As INI.Key() = _Section.Keys
        Try
            ' Redrawing is suspended while keys are added, and the Finally makes EndUpdate run
            ' even if loading throws.
            cmbFaceParamerters.BeginUpdate()

            For i As Int32 = 0 To k.GetUpperBound(0)
                If k(i).Name = String.Empty Then ' nameless entry (as the default section, which has no name)
                    Continue For
                End If
                cmbFaceParamerters.Items.Add(k(i))
            Next

            cmbSearchType.DataSource = [Enum].GetValues(GetType(ObjectDetectorSearchMode))
            cmbSearchDirection.DataSource = [Enum].GetValues(GetType(ObjectDetectorScalingMode))

            setToDefault()

        Finally
            cmbFaceParamerters.EndUpdate()
        End Try
    End Sub
    Private Sub setToDefault()
        ' These are list positions, so they depend on the order of the enums and the image-size
        ' items, and each must be below its list's count or the setter throws.
        cmbSearchType.SelectedIndex = 2
        cmbSearchDirection.SelectedIndex = 1
        cmbImageSize.SelectedIndex = 2
        ' Setting the value raises ValueChanged, which recomputes the size label through
        ' cmbImageSize_SelectedIndexChanged.
        numMinFaceDivisor.Value = 15
    End Sub
    ''' <summary>
    ''' Close
    ''' </summary>
    ''' <param name="sender">Object</param>
    ''' <param name="e">EventArgs</param>
    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        DialogResult = DialogResult.OK
        Close()
    End Sub
    ''' <summary>
    ''' Add
    ''' </summary>
    ''' <param name="sender">Object</param>
    ''' <param name="e">EventArgs</param>
    Private Sub btnFavoriteAdd_Click(sender As Object, e As EventArgs) Handles btnFavoriteAdd.Click
        Dim Key As INI.Key = Nothing, sName As String = cmbFaceParamerters.Text

        If String.IsNullOrEmpty(sName) Then Return

        sName = sName.Trim
        If Not INI.FileBase.TestSectionName(sName) Then
            RenraRia.MessageBox.Message.Show(INI.FileBase.ResourceString(INI.FileBase.ResourceIndex.ErrorMessageInvalidLiterals), String.Empty, RenraRia.MessageBox.eIcon.None, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
            Return
        End If
        If _Section.KeyExists(sName) Then
            Dim Data As RenraRia.MessageBox.eButton = RenraRia.MessageBox.Message.Show("Do you want to override it?", "", RenraRia.MessageBox.eIcon.Question, RenraRia.MessageBox.eButton.YesNo, RenraRia.MessageBox.eButton.None, "")
            Select Case Data
                Case RenraRia.MessageBox.eButton.No
                    Return
                Case Else
                    ' The field order here must match the split indices read back in
                    ' cmbFaceParamerters_SelectedIndexChanged.
                    _Section.Key(sName) = cmbImageSize.SelectedItem.ToString & "," & cmbSearchType.SelectedItem.ToString & "," & cmbSearchDirection.SelectedItem.ToString & "," & numMinFaceDivisor.Value & "," & chkMultiProcessor.Checked.ToString & "," & chkFilter.Checked.ToString
            End Select
        Else
            Key = New INI.Key(sName, cmbImageSize.SelectedItem.ToString & "," & cmbSearchType.SelectedItem.ToString & "," & cmbSearchDirection.SelectedItem.ToString & "," & numMinFaceDivisor.Value & "," & chkMultiProcessor.Checked.ToString & "," & chkFilter.Checked.ToString, String.Empty)
            _Section.KeyAdd(Key)
            ' The same Key object goes into both the section and the list, so Delete can hand the
            ' selected item back to KeyDelete.
            cmbFaceParamerters.Items.Add(Key)
        End If
    End Sub
    ''' <summary>
    ''' Delete
    ''' </summary>
    ''' <param name="sender">Object.</param>
    ''' <param name="e">EventArgs.</param>
    Private Sub btnFavoritesDel_Click(sender As Object, e As EventArgs) Handles btnFavoritesDel.Click
        Dim i As Int32 = cmbFaceParamerters.SelectedIndex
        If i = -1 Then Return
        _Section.KeyDelete(DirectCast(cmbFaceParamerters.SelectedItem, INI.Key))
        i = cmbFaceParamerters.SelectedIndex
        ' After removal, the same position holds the next item, or the last item is chosen; if the
        ' list empties, Count - 1 gives -1, which clears the selection and restores the defaults.
        cmbFaceParamerters.Items.RemoveAt(cmbFaceParamerters.SelectedIndex)
        If i < cmbFaceParamerters.Items.Count Then
            cmbFaceParamerters.SelectedIndex = i
        Else
            cmbFaceParamerters.SelectedIndex = cmbFaceParamerters.Items.Count - 1
        End If
    End Sub
    ''' <summary>
    ''' Change
    ''' </summary>
    ''' <param name="sender">Object.</param>
    ''' <param name="e">EventArgs.</param>
    Private Sub cmbFaceParamerters_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbFaceParamerters.SelectedIndexChanged
        Dim Index As Int32 = cmbFaceParamerters.SelectedIndex
        If Index = -1 Then
            setToDefault()
            Return
        End If
        ' Two False fields are appended so that a value with only four fields still yields ra(4)
        ' and ra(5). For example, "320,A,B,15" gives six parts with both flags False, while the
        ' extra fields of a six-field value are ignored.
        Dim r As String = DirectCast(cmbFaceParamerters.SelectedItem, INI.Key).Value + "," + False.ToString + "," + False.ToString
        Dim ra As String() = r.Split(","c)
        cmbImageSize.SelectedItem = ra(0)
        cmbSearchType.SelectedItem = [Enum].Parse(GetType(ObjectDetectorSearchMode), ra(1)) ' the list holds the enum values, the favourite their names
        cmbSearchDirection.SelectedItem = [Enum].Parse(GetType(ObjectDetectorScalingMode), ra(2))
        ' The string parts rely on Visual Basic's implicit conversion to Decimal and Boolean, so
        ' "True" and "False" convert.
        numMinFaceDivisor.Value = ra(3)
        chkMultiProcessor.Checked = ra(4)
        chkFilter.Checked = ra(5)
    End Sub
    ''' <summary>
    ''' Change
    ''' </summary>
    ''' <param name="sender">Object.</param>
    ''' <param name="e">EventArgs.</param>
    Private Sub cmbImageSize_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbImageSize.SelectedIndexChanged, numMinFaceDivisor.ValueChanged
        Try
            ' This handler also runs when the divisor changes. A missing image-size selection or a
            ' zero divisor throws, and the Catch then clears the label.
            Dim I32 As Int32, Divisor As Int32
            Dim t As String = cmbImageSize.SelectedItem.ToString
            Divisor = numMinFaceDivisor.Value

            If Not Int32.TryParse(t, I32) Then
                staSize.Text = String.Empty
                Return
            End If
            ' Integer division, for example 640 \ 15 = 42, shows "42 x 42".
            Divisor = I32 \ Divisor
            staSize.Text = Divisor & " x " & Divisor
        Catch
            staSize.Text = String.Empty
        End Try
    End Sub
End Class
