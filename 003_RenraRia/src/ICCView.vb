Imports RenraRia.Dialog.Routinen.Controls

''' <summary>
''' Der ICC-Reiter des Hauptfensters: zeigt das eingebettete Farbprofil des Bildes (Kopf und Einträge
''' des Profils) und exportiert, importiert oder löscht es über die Werkzeugleiste des Reiters.
''' </summary>
Public Class ICCView

    ' Namen der Schaltflächen der Werkzeugleiste (ToolStripICCProfile)
    Public Const ToolStripItemExport As String = "tsbICCExport"
    Public Const ToolStripItemImport As String = "tsbICCImport"
    Public Const ToolStripItemDelete As String = "tsbICCDelete"

    ''' <summary>
    ''' Both import and export use this filter: the first pair offers .icc and .icm files, the
    ''' second offers all files.
    ''' </summary>
    Private Const ProfileFilter As String = "ICC (*.icc;*.icm)|*.icc;*.icm|*.*|*.*"

    ''' <summary>
    ''' Raised only when Dirty is set to True; setting it back to False raises nothing.
    ''' </summary>
    Public Event IsDirty()

    Private ReadOnly _TabPage As TabPage
    Private ReadOnly _INI As INI.FileBase
    ''' <summary>
    ''' The grid and the tool strip are located by searching the page, so either can be Nothing;
    ''' every use below checks for that first.
    ''' </summary>
    Private WithEvents _Grid As WPSectionGrid
    Private WithEvents _ToolStrip As ToolStrip
    Private _Picture As RenraRia.Picture.Picture
    Private _Dirty As Boolean

    Public Sub New(ByVal Page As TabPage, ByVal INI As INI.FileBase)
        _TabPage = Page
        _INI = INI
        _Grid = FindControl(Of WPSectionGrid)(Page)
        _ToolStrip = FindControl(Of ToolStrip)(Page)
        ' _Picture is still Nothing here, so the first refresh disables all three buttons and
        ' leaves the grid empty.
        ShowProfile()
    End Sub

    ''' <summary>
    ''' Searches depth-first: each direct child is tested before its own children are searched, and
    ''' the first match wins. Returns Nothing when no control of type T exists anywhere below
    ''' Parent.
    ''' </summary>
    Private Shared Function FindControl(Of T As Control)(ByVal Parent As Control) As T
        For Each Child As Control In Parent.Controls
            If TypeOf Child Is T Then Return DirectCast(Child, T)
            Dim Found As T = FindControl(Of T)(Child)
            If Found IsNot Nothing Then Return Found
        Next
        Return Nothing
    End Function

    Public Property Picture As RenraRia.Picture.Picture
        Get
            Return _Picture
        End Get
        Set(value As RenraRia.Picture.Picture)
            _Picture = value
            ' Every assignment, including Nothing, refreshes both the buttons and the grid.
            ShowProfile()
        End Set
    End Property

    Public Property Dirty As Boolean
        Get
            Return _Dirty
        End Get
        Set(value As Boolean)
            _Dirty = value
            If value Then RaiseEvent IsDirty()
        End Set
    End Property

    ' Eine Zeile je Angabe des Profils: Bezeichnung und Wert (im Text des Profils durch "##" getrennt)
    Private Sub ShowProfile()
        Dim HasProfile As Boolean = _Picture IsNot Nothing AndAlso _Picture.HasICC
        If _ToolStrip IsNot Nothing Then
            SetEnabled(ToolStripItemExport, HasProfile)
            ' A read-only picture can still export its profile, but delete and import both need
            ' write access.
            SetEnabled(ToolStripItemDelete, HasProfile AndAlso Not _Picture.IsReadOnly)
            SetEnabled(ToolStripItemImport, _Picture IsNot Nothing AndAlso Not _Picture.IsReadOnly)
        End If
        If _Grid Is Nothing Then Return
        With _Grid
            Try
                .SuspendLayout()
                .ClearAllSection()
                ' Leaving here still runs the Finally block, so ResumeLayout always pairs with the
                ' SuspendLayout above.
                If Not HasProfile Then Return
                Dim Section As RenraRia.Dialog.Routinen.Controls.Grid.Section = .Sections("ICC")
                If Section Is Nothing Then Section = .Sections.Add("ICC")
                Dim Profile As New RenraRia.Picture.ColorProfile.ICC(_Picture.ICCObject)
                ' Splitting on both CRLF and LF, and dropping empty entries, keeps blank lines
                ' from becoming grid rows.
                For Each Line As String In Profile.Structure().Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                    ' Example: "│ Version##4.3" becomes the label "Version" and the value "4.3". A
                    ' line without "##" goes whole into the first cell, and the second cell stays
                    ' empty.
                    Dim Text As String = Line.Trim.TrimStart("│"c).Trim
                    Dim Split As Integer = Text.IndexOf("##", StringComparison.Ordinal)
                    Dim Row As New DataGridViewRow
                    Row.CreateCells(_Grid)
                    Row.Cells(0).Value = If(Split < 0, Text, Text.Substring(0, Split))
                    ' Grids with only one column get just the label.
                    If Row.Cells.Count > 1 Then Row.Cells(1).Value = If(Split < 0, "", Text.Substring(Split + 2))
                    Section.Rows.Add(Row)
                Next
                Section.Show()
            Catch ex As Exception
                ' Failures are only written to the log, so rows added before the error stay
                ' visible.
                AppFunctions.ProtokollAppendText("ICC: " & ex.Message)
            Finally
                .ResumeLayout()
            End Try
        End With
    End Sub

    Private Sub SetEnabled(ByVal Name As String, ByVal Enabled As Boolean)
        Dim Item As ToolStripItem = _ToolStrip.Items(Name)
        ' Unknown button names are skipped.
        If Item IsNot Nothing Then Item.Enabled = Enabled
    End Sub

    Private Sub _ToolStrip_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles _ToolStrip.ItemClicked
        If _Picture Is Nothing Then Return
        Select Case e.ClickedItem.Name
            Case ToolStripItemExport
                If Not _Picture.HasICC Then Return
                ' The suggested file name is the picture's base name with ".icc", for example
                ' "photo.jpg" becomes "photo.icc".
                Using Dialog As New SaveFileDialog With {.Filter = ProfileFilter, .DefaultExt = "icc", .FileName = System.IO.Path.GetFileNameWithoutExtension(_Picture.FileName) & ".icc"}
                    If Dialog.ShowDialog(_TabPage.FindForm) = DialogResult.OK Then System.IO.File.WriteAllBytes(Dialog.FileName, _Picture.ICCObject.toArray)
                End Using
            Case ToolStripItemImport
                Using Dialog As New OpenFileDialog With {.Filter = ProfileFilter}
                    If Dialog.ShowDialog(_TabPage.FindForm) = DialogResult.OK Then
                        ' The whole file content replaces the profile. Setting Dirty raises
                        ' IsDirty, and the refresh then enables export and delete for the new
                        ' profile.
                        _Picture.ICCObject = New Binary(System.IO.File.ReadAllBytes(Dialog.FileName))
                        Dirty = True
                        ShowProfile()
                    End If
                End Using
            Case ToolStripItemDelete
                If Not _Picture.HasICC Then Return
                ' Removes the profile from the picture. The picture is then marked dirty and the
                ' tab is refreshed to show the change.
                _Picture.ICCObject = Nothing
                Dirty = True
                ShowProfile()
        End Select
    End Sub

End Class
