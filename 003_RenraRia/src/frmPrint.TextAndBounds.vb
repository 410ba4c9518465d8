Imports System.Drawing.Printing
Imports WPImage
Imports RenraRia
Imports RenraRia.Dialog
Imports RenraRia.Dialog.Listen
Imports RenraRia.Localization

Partial Public Class frmPrint
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

    <Serializable()>
    Partial Public Class DocumentServer
        Implements FigureTextServer

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' NonSerialized keeps the form reference out of serialization, so a deserialized
        ''' DocumentServer has Document = Nothing until it is assigned again.
        ''' </summary>
        <NonSerialized()>
        Protected _Document As frmPrint = Nothing
        Public Property Document As frmPrint
            Get
                Return _Document
            End Get
            Set(ByVal value As frmPrint)
                _Document = value
            End Set
        End Property

        ''' <summary>
        ''' This and ClearMemory have empty bodies, so calls through FigureTextServer change nothing
        ''' on this server.
        ''' </summary>
        Public Sub ClearCloneInfo() Implements FigureTextServer.ClearCloneInfo
            'Nichts tun
        End Sub

        Public Sub ClearMemory() Implements FigureTextServer.ClearMemory
            'Nichts tun
        End Sub

        ''' <summary>
        ''' Returns Nothing rather than a server, so callers cloning through the interface must cope
        ''' with a null result.
        ''' </summary>
        Public Function CloneFrom() As FigureTextServer Implements FigureTextServer.CloneFrom
            Return Nothing
        End Function

        ''' <summary>
        ''' Nothing converts to the default Date value (Date.MinValue), so callers receive that
        ''' value, not a null.
        ''' </summary>
        Public Function CreationTime() As Date Implements FigureTextServer.CreationTime
            Return Nothing
        End Function

    End Class

#Region "Eigene Felder"

#End Region

#Region "PrintElements"

#End Region

#Region "Controls"

#End Region

#Region "Eigene Methoden"

    ''' <summary>
    ''' Builds a pick list of text servers and assigns the chosen one to the TextFigure of the
    ''' selected tree node. The list index and the position in mFigures stay aligned, so the chosen
    ''' string maps straight back to its server object. Any exception from parsing or casting is
    ''' caught by the empty Catch, which ends the handler quietly.
    ''' </summary>
    Private Sub btnTextServerObject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTextServerObject.Click
        Dim mFigures As List(Of FigureTextServer) = PrintPreview.GetAllTextServerFigures
        Dim mIndex As Integer
        ' Inserting the document's own server at position 0 gives it label "0!" and shifts every
        ' preview figure up by one, in both lists alike.
        mFigures.Insert(0, DocumentTextServer)
        Dim mItemsList As List(Of String) = New List(Of String)(mFigures.Count)
        For mIndex = 0 To mFigures.Count - 1
            Dim mFigure As FigureTextServer = mFigures(mIndex)
            ' For example, index 2 with Name "Title" and Type "Text" gives "2! Title (Text)". The
            ' numeric prefix keeps entries distinct even when names repeat, which IndexOf below
            ' depends on.
            mItemsList.Add(mIndex.ToString & "! " & mFigure.Name & " (" & mFigure.Type & ")")
            mFigure = Nothing
        Next
        ' An empty or null result is treated as a cancelled selection at the next check.
        Dim mResult As String = ListenAuswahl(Me, mItemsList.ToArray, _Resources(79), False, Nothing, Nothing)
        Try
            If String.IsNullOrEmpty(mResult) Then Exit Sub
            ' Must run before mResult is trimmed, because only the full label matches an entry in
            ' mItemsList.
            Dim mIntIndex As Integer = mItemsList.IndexOf(mResult)
            ' Tracing "2! Title (Text)": cutting after the first space gives "Title (Text)", and
            ' the next line keeps text before "(", giving "Title " with its trailing space. A name
            ' containing "(" is cut at that character.
            mResult = mResult.Substring(mResult.IndexOf(" "c) + 1)
            mResult = mResult.Substring(0, mResult.IndexOf("("c))
            txtTextServerName.Text = mResult
            ' Invalidate followed by Update forces an immediate repaint instead of waiting for the
            ' message queue.
            txtTextServerName.Invalidate()
            txtTextServerName.Update()
            ' The selected node must be a FigureTreeNode holding a TextFigure. Otherwise the cast
            ' throws into the Catch after the name box has already been changed.
            CType(CType(treeElements.SelectedNode, FigureTreeNode).Figure, TextFigure).TextServer = mFigures(mIntIndex)
            PrintPreview.Invalidate()
            PrintPreview.Update()
        Catch
        End Try
    End Sub

#Region "Textformat"

    ''' <summary>
    ''' _ElementsIntern is set while this code changes figures or controls, so handlers raised as a
    ''' side effect return at their first line. Finally clears it on every path, including the Exit
    ''' Sub when no TextFigure is selected.
    ''' </summary>
    Private Sub btnTextBold_CheckedChanged(ByVal sender As Object, ByVal e As ColorButton.CheckedEventArgs) Handles btnTextBold.CheckedChanged
        If _ElementsIntern Then Exit Sub
        Try
            _ElementsIntern = True
            Dim mTextFigure As TextFigure = TryCast(PrintPreview.SelectedFigure, TextFigure)
            If mTextFigure Is Nothing Then Exit Sub
            mTextFigure.Bold = btnTextBold.Checked
            PrintPreview.Invalidate()
            PrintPreview.Update()
        Finally
            _ElementsIntern = False
        End Try
    End Sub

    Private Sub btnTextItalic_CheckedChanged(ByVal sender As Object, ByVal e As ColorButton.CheckedEventArgs) Handles btnTextItalic.CheckedChanged
        If _ElementsIntern Then Exit Sub
        Try
            _ElementsIntern = True
            Dim mTextFigure As TextFigure = TryCast(PrintPreview.SelectedFigure, TextFigure)
            If mTextFigure Is Nothing Then Exit Sub
            mTextFigure.Italic = btnTextItalic.Checked
            PrintPreview.Invalidate()
            PrintPreview.Update()
        Finally
            _ElementsIntern = False
        End Try
    End Sub

    Private Sub btnTextUnderline_CheckedChanged(ByVal sender As Object, ByVal e As ColorButton.CheckedEventArgs) Handles btnTextUnderline.CheckedChanged
        If _ElementsIntern Then Exit Sub
        Try
            _ElementsIntern = True
            Dim mTextFigure As TextFigure = TryCast(PrintPreview.SelectedFigure, TextFigure)
            If mTextFigure Is Nothing Then Exit Sub
            mTextFigure.Underline = btnTextUnderline.Checked
            PrintPreview.Invalidate()
            PrintPreview.Update()
        Finally
            _ElementsIntern = False
        End Try
    End Sub

    ''' <summary>
    ''' All nine radio buttons share this handler. It reads which button is checked instead of using
    ''' sender, so the alignment follows whichever button is checked when the event runs. For
    ''' example, radTextUR checked maps to BottomRight.
    ''' </summary>
    Private Sub radText_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles radTextOL.CheckedChanged, radTextOM.CheckedChanged, radTextOR.CheckedChanged, radTextL.CheckedChanged, radTextM.CheckedChanged, radTextR.CheckedChanged, radTextUL.CheckedChanged, radTextUM.CheckedChanged, radTextUR.CheckedChanged
        ' Both early exits come before the Try, so they leave the preview unrepainted and
        ' _ElementsIntern untouched.
        If _ElementsIntern Then Exit Sub
        Dim mTextFigure As TextFigure = TryCast(PrintPreview.SelectedFigure, TextFigure)
        If mTextFigure Is Nothing Then Exit Sub
        Try
            _ElementsIntern = True
            ' Select Case True takes the first case whose condition is True. Each Exit Sub still
            ' runs the Finally below, which repaints and clears the flag.
            Select Case True
                Case radTextOL.Checked : mTextFigure.Alignment = ContentAlignment.TopLeft : Exit Sub
                Case radTextOM.Checked : mTextFigure.Alignment = ContentAlignment.TopCenter : Exit Sub
                Case radTextOR.Checked : mTextFigure.Alignment = ContentAlignment.TopRight : Exit Sub
                Case radTextL.Checked : mTextFigure.Alignment = ContentAlignment.MiddleLeft : Exit Sub
                Case radTextM.Checked : mTextFigure.Alignment = ContentAlignment.MiddleCenter : Exit Sub
                Case radTextR.Checked : mTextFigure.Alignment = ContentAlignment.MiddleRight : Exit Sub
                Case radTextUL.Checked : mTextFigure.Alignment = ContentAlignment.BottomLeft : Exit Sub
                Case radTextUM.Checked : mTextFigure.Alignment = ContentAlignment.BottomCenter : Exit Sub
                Case radTextUR.Checked : mTextFigure.Alignment = ContentAlignment.BottomRight : Exit Sub
            End Select
        Finally
            PrintPreview.Invalidate()
            PrintPreview.Update()
            _ElementsIntern = False
        End Try
    End Sub

#End Region

#Region "Steuerelemente"

    ''' <summary>
    ''' This handler runs on both checking and unchecking and sets _BoundType without reading
    ''' radOrigin.Checked. It then redisplays the selected figure's bounds with _ElementsIntern set,
    ''' so handlers reacting to that redisplay return early. radBounds and radClientBounds follow
    ''' the same pattern.
    ''' </summary>
    Private Sub radOrigin_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles radOrigin.CheckedChanged
        _BoundType = BoundType.Origin
        Try
            _ElementsIntern = True
            _ShowFigureBounds(PrintPreview.SelectedFigure())
        Finally
            _ElementsIntern = False
        End Try
    End Sub

    Private Sub radBounds_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles radBounds.CheckedChanged
        _BoundType = BoundType.Bounds
        Try
            _ElementsIntern = True
            _ShowFigureBounds(PrintPreview.SelectedFigure())
        Finally
            _ElementsIntern = False
        End Try
    End Sub

    Private Sub radClientBounds_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles radClientBounds.CheckedChanged
        _BoundType = BoundType.Client
        Try
            _ElementsIntern = True
            _ShowFigureBounds(PrintPreview.SelectedFigure())
        Finally
            _ElementsIntern = False
        End Try
    End Sub

#End Region

#Region "EigenschaftsKopierung"

    ''' <summary>
    ''' Switches all four copy buttons (X, Y, width, height) together. True stores each numeric
    ''' field's current value in its copy button's Tag, checks the button and enables its paste
    ''' button; False clears all of them. Setting Checked raises the copy buttons' own handlers.
    ''' With Control held, those handlers call back here and stop at the _ElementsIntern guard;
    ''' otherwise they store the same Tag value again.
    ''' </summary>
    Private Sub BoundCopyEnabled(ByVal value As Boolean)
        If _ElementsIntern Then Exit Sub
        Try
            _ElementsIntern = True
            If Not value Then
                btnXPaste.Enabled = False : btnXCopy.Tag = Nothing : btnXCopy.Checked = False
                btnYPaste.Enabled = False : btnYCopy.Tag = Nothing : btnYCopy.Checked = False
                btnWidthPaste.Enabled = False : btnWidthCopy.Tag = Nothing : btnWidthCopy.Checked = False
                btnHeightPaste.Enabled = False : btnHeightCopy.Tag = Nothing : btnHeightCopy.Checked = False
                Exit Sub
            ElseIf value Then
                btnXPaste.Enabled = True : btnXCopy.Tag = numPosX.Value : btnXCopy.Checked = True
                btnYPaste.Enabled = True : btnYCopy.Tag = numPosY.Value : btnYCopy.Checked = True
                btnWidthPaste.Enabled = True : btnWidthCopy.Tag = numWidth.Value : btnWidthCopy.Checked = True
                btnHeightPaste.Enabled = True : btnHeightCopy.Tag = numHeight.Value : btnHeightCopy.Checked = True
                Exit Sub
            End If
        Finally
            _ElementsIntern = False
        End Try
    End Sub

    ''' <summary>
    ''' With Control held, the new checked state is applied to all four bounds through
    ''' BoundCopyEnabled. Otherwise only X is affected. For example, checking while numPosX shows
    ''' 12.5 stores 12.5 in Tag and enables btnXPaste; unchecking clears Tag and disables paste.
    ''' </summary>
    Private Sub btnXCopy_CheckedChanged(ByVal sender As Object, ByVal e As ColorButton.CheckedEventArgs) Handles btnXCopy.CheckedChanged
        Dim mButton As ColorButton = sender
        ' ModifierKeys And Keys.Control is a bitwise test; any nonzero result converts to True.
        If ModifierKeys And Keys.Control Then
            BoundCopyEnabled(mButton.Checked)
        Else
            Select Case True
                Case Not mButton.Checked : btnXPaste.Enabled = False : mButton.Tag = Nothing
                Case mButton.Checked : btnXPaste.Enabled = True : mButton.Tag = numPosX.Value
            End Select
        End If
        mButton = Nothing
    End Sub

    ''' <summary>
    ''' Same scheme as btnXCopy, for numPosY and btnYPaste.
    ''' </summary>
    Private Sub btnYCopy_CheckedChanged(ByVal sender As Object, ByVal e As ColorButton.CheckedEventArgs) Handles btnYCopy.CheckedChanged
        Dim mButton As ColorButton = sender
        If ModifierKeys And Keys.Control Then
            BoundCopyEnabled(mButton.Checked)
        Else
            Select Case True
                Case Not mButton.Checked : btnYPaste.Enabled = False : mButton.Tag = Nothing
                Case mButton.Checked : btnYPaste.Enabled = True : mButton.Tag = numPosY.Value
            End Select
        End If
        mButton = Nothing
    End Sub

    ''' <summary>
    ''' Same scheme as btnXCopy, for numWidth and btnWidthPaste.
    ''' </summary>
    Private Sub btnWidthCopy_CheckedChanged(ByVal sender As Object, ByVal e As ColorButton.CheckedEventArgs) Handles btnWidthCopy.CheckedChanged
        Dim mButton As ColorButton = sender
        If ModifierKeys And Keys.Control Then
            BoundCopyEnabled(mButton.Checked)
        Else
            Select Case True
                Case Not mButton.Checked : btnWidthPaste.Enabled = False : mButton.Tag = Nothing
                Case mButton.Checked : btnWidthPaste.Enabled = True : mButton.Tag = numWidth.Value
            End Select
        End If
        mButton = Nothing
    End Sub

    ''' <summary>
    ''' Same scheme as btnXCopy, for numHeight and btnHeightPaste.
    ''' </summary>
    Private Sub btnHeightCopy_CheckedChanged(ByVal sender As Object, ByVal e As ColorButton.CheckedEventArgs) Handles btnHeightCopy.CheckedChanged
        Dim mButton As ColorButton = sender
        If ModifierKeys And Keys.Control Then
            BoundCopyEnabled(mButton.Checked)
        Else
            Select Case True
                Case Not mButton.Checked : btnHeightPaste.Enabled = False : mButton.Tag = Nothing
                Case mButton.Checked : btnHeightPaste.Enabled = True : mButton.Tag = numHeight.Value
            End Select
        End If
        mButton = Nothing
    End Sub

    ''' <summary>
    ''' Writes back only the values whose copy button is checked, in the order X, Y, width, height.
    ''' Fields with an unchecked copy button keep their current value.
    ''' </summary>
    Private Sub BoundPaste()
        If btnXCopy.Checked Then numPosX.Value = btnXCopy.Tag
        If btnYCopy.Checked Then numPosY.Value = btnYCopy.Tag
        If btnWidthCopy.Checked Then numWidth.Value = btnWidthCopy.Tag
        If btnHeightCopy.Checked Then numHeight.Value = btnHeightCopy.Tag
    End Sub

    ''' <summary>
    ''' A paste button is only enabled while its copy button is checked, so Tag holds a stored value
    ''' here. Control switches to pasting every checked value at once; the other three paste
    ''' handlers work the same way.
    ''' </summary>
    Private Sub btnXPaste_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnXPaste.Click
        If ModifierKeys And Keys.Control Then
            BoundPaste()
        Else
            numPosX.Value = btnXCopy.Tag
        End If
    End Sub

    Private Sub btnYPaste_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnYPaste.Click
        If ModifierKeys And Keys.Control Then
            BoundPaste()
        Else
            numPosY.Value = btnYCopy.Tag
        End If
    End Sub

    Private Sub btnWidthPaste_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnWidthPaste.Click
        If ModifierKeys And Keys.Control Then
            BoundPaste()
        Else
            numWidth.Value = btnWidthCopy.Tag
        End If
    End Sub

    Private Sub btnHeightPaste_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnHeightPaste.Click
        If ModifierKeys And Keys.Control Then
            BoundPaste()
        Else
            numHeight.Value = btnHeightCopy.Tag
        End If
    End Sub

#End Region

#End Region

#Region "CompatibleText"

    ''' <summary>
    ''' Runs the figure helper dialog on the current base figure and, on OK, rebuilds every page
    ''' from its template figures. Pages, preview figures and page selector entries are cleared
    ''' first, then refilled from the dialog's count and templates.
    ''' </summary>
    Private Sub tsbAssistance_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbAssistance.Click
        If _Document Is Nothing Then CreateDocument(Nothing)
        Dim mScrollPosition As PointF = GetScrollPosition()
        Using mForm As dlgFigureHelper = New dlgFigureHelper(PrintPreview.BaseFigure)
            If mForm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                _Pages.Clear()
                PrintPreview.BaseFigure = Nothing
                PrintPreview.Figures.Clear()
                tscPage.Items.Clear()
                Dim mCount As Integer = mForm.numCount.Value
                Dim mIndex As Integer = 0
                Dim mFigures As List(Of FigureItem) = mForm.CreateFigures()
                ' "/" is floating-point division in Visual Basic, so Ceiling counts a partial
                ' page. For example, a count of 10 with 4 templates gives 3 pages. The template
                ' list must not be empty, since its count is the divisor.
                Dim mPages As Integer = Math.Ceiling(mCount / mFigures.Count)
                _CurrentPage = -1
                For mPage As Integer = 0 To mPages - 1
                    ' Trims templates on the last page. Continuing the example, on page 3 mIndex
                    ' is 8, and 8 + 4 > 10, so mTemp is 2 and two templates are removed, leaving
                    ' 2. The list itself is shortened, so this only happens on the final
                    ' iteration.
                    If mIndex + mFigures.Count > mCount Then
                        Dim mTemp As Integer = mCount - mIndex
                        mFigures.RemoveRange(mTemp, mFigures.Count - mTemp)
                    End If
                    Dim mPageObj As New Page()
                    mPageObj.PageItem = New PaperFigure(_Document.DefaultPageSettings)
                    _Pages.Add(mPageObj)
                    tscPage.Items.Add(_Pages.Count.ToString)
                    Try
                        _ElementsIntern = True
                        ' Visual Basic array bounds are upper bounds, so Count - 1 gives exactly
                        ' Count elements.
                        Dim mPageFigures(mFigures.Count - 1) As FigureItem
                        For mFigure As Integer = 0 To mPageFigures.GetUpperBound(0)
                            ' mIndex is incremented before use, so figures are numbered from 1
                            ' across all pages. With 4 templates, page 2 starts at 5.
                            mIndex += 1
                            ' Each page receives the result of Clone, not the template object
                            ' itself.
                            mPageFigures(mFigure) = mFigures(mFigure).Clone
                            If TypeOf mPageFigures(mFigure) Is GroupFigure Then
                                With CType(mPageFigures(mFigure), GroupFigure)
                                    ' _Resources(78) is a format string whose placeholder receives
                                    ' the running figure number.
                                    .SetName(String.Format(_Resources(78), mIndex))
                                    ' Within each group, the first FigureTextServer found becomes
                                    ' the TextServer of every FigureTextClient in that group.
                                    ' Groups without a server leave their clients unchanged.
                                    Dim mTextFigure As FigureTextServer = Nothing
                                    For Each mGroupFigure As FigureItem In .Figures
                                        If TypeOf mGroupFigure Is FigureTextServer Then
                                            mTextFigure = mGroupFigure
                                            Exit For
                                        End If
                                    Next
                                    If mTextFigure IsNot Nothing Then
                                        For Each mGroupFigure As FigureItem In .Figures
                                            If TypeOf mGroupFigure Is FigureTextClient Then
                                                With CType(mGroupFigure, FigureTextClient)
                                                    .TextServer = mTextFigure
                                                End With
                                            End If
                                        Next
                                    End If
                                End With
                            End If
                        Next
                        _Pages(mPage).Figures = mPageFigures
                    Finally
                        _ElementsIntern = False
                    End Try
                Next
                ' Loads page 0 into the preview between BeginUpdate and EndUpdate. Finally
                ' guarantees EndUpdate and the flag reset even if loading fails.
                With PrintPreview
                    Try
                        _ElementsIntern = True
                        _CurrentPage = 0
                        .BeginUpdate()
                        .BaseFigure = _Pages(_CurrentPage).PageItem
                        .Figures.Clear()
                        .Figures.AddRange(_Pages(_CurrentPage).Figures)
                    Finally
                        _ElementsIntern = False
                        .EndUpdate(True)
                    End Try
                End With
                RefreshElementsItems()
                _CurrentPage = -1
                Page = 1
            End If
            ' Runs whether the dialog ended with OK or not.
            PrintPreview.Update()
        End Using
    End Sub

    ''' <summary>
    ''' The button's color is its state. Green turns compatible printing off and maroon turns it on.
    ''' Any other color does nothing, so the setter below must have set the color first.
    ''' </summary>
    Private Sub tssbCompatibleText_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tssbCompatibleText.Click
        Select Case tssbCompatibleText.BackColor
            Case Color.ForestGreen : CompatiblePrint = False
            Case Color.Maroon : CompatiblePrint = True
        End Select
    End Sub

    ''' <summary>
    ''' The setter keeps color, text, tooltip and _CompatiblePrint in step, because the click
    ''' handler reads the state back from BackColor alone.
    ''' </summary>
    Private Property CompatiblePrint As Boolean
        Get
            Return _CompatiblePrint
        End Get
        Set(ByVal value As Boolean)
            If Not value Then
                tssbCompatibleText.BackColor = Color.Maroon
                tssbCompatibleText.Text = _Resources(80)
                tssbCompatibleText.ToolTipText = _Resources(81)
                _CompatiblePrint = False
            ElseIf value Then
                tssbCompatibleText.BackColor = Color.ForestGreen
                tssbCompatibleText.Text = _Resources(82)
                tssbCompatibleText.ToolTipText = _Resources(83)
                _CompatiblePrint = True
            End If
        End Set
    End Property

#End Region

End Class
