Option Explicit On
Imports RenraRia.Dialog.Routinen.Controls.Grid

Partial Public Class POI
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource

#Region "Dirty"
    ''' <summary>
    ''' Members take consecutive values from zero in declaration order, so inserting or reordering a
    ''' member shifts the value of every later member.
    ''' </summary>
    Public Enum ResourceIndex
        MsgBoxPOICloseTitle
        MsgBoxAskForSave
        ColPriorityToolTipText
        MsgboxContextMenuNotCreatedTitle
        MsgboxContextMenuNotCreated
        'InifileResources
        INIItemAreaName
        INIItemArea3
        INIItemArea4
        INIItemArea5
        INIItemArea10
        INIItemArea20
        INIItemArea21
        INIItemArea30
        INIItemArea40
        INIItemArea41
        INIItemArea50
        INIItemAdminName
        INIItemAdmin60
        INIItemAdmin61
        INIItemAdmin62
        INIItemAdmin63
        INIItemAdmin64
        INIItemAdmin65
        INIItemAdmin66
        INIItemLocationName
        INIItemLocation71
        INIItemLocation72
        INIItemLocation73
        INIItemLocation74
        INIItemLocation75
        INIItemPlaceName
        INIItemPlace80
        INIItemPlace81
        INIItemPlace82
        INIItemPlace89
        INIItemSightName
        INIItemSight90
        INIItemSight91
        INIItemSight94
        INIItemSight96
        INIItemSight99
        INIItemInstitutionName
        INIItemInstitution500
        INIItemInstitution550
        INIItemInstitution600
        INIItemPOIName
        INIItemHomeName
        MsgBoxLoadWayPointsTitle
        MsgBoxSectionAlreadyExistsWayPointIntegration
        ListTitlePOISection
        MsgBoxErrorPOINotSaved
        MsgBoxInfoSelectSectionOrRowEntryCoordinate
        MsgBoxAskDeleteSection
        MsgBoxErrorDocPathCouldNotCreated
        OFDImportTitle
        OFDImportFilter
        MsgBoxAskImportInSection
        StateLoadingReadySectionOpen
        SFDExportTitle
        SFDExportFilter
        MsgBoxNoSectionsFound
        AWSFWTitleSelectLocations
        MsgBoxLocationsImportedReadyTitle
        MsgBoxLocationsImportedReady
        AWSFWTitleSelectSections
        AWSFWTitleSelectKeywords
        MsgBoxInfoNoRecordSelected
        MsgBoxInfoSectionHeadIsNoRecord
        MsgBoxInfoMinOneRecordEmpty
        MsgBoxSetGPSTitle
        MsgBoxAskGPSToReplace
        AppExeptionNoImageLoaded
        AppExeptionLoadingError
        AppExeptionImageIncompatible
        AppExeptionNoExifBlockInImage
        AppExeptionNoGPSLocatorInImage
        AppExeptionInsufficientDataLatitude
        AppExeptionInsufficientDataLongitude
        AppExeptionIncorrectGPSData
        MsgBoxUnexpectedError
    End Enum
#End Region 'EOR


    ''' <summary>
    ''' F2 on a section row opens the header editor for that section; F2 on any other row is left to
    ''' the grid's default handling.
    ''' </summary>
    Private Sub GrdPOIList_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles grdPOIList.KeyDown
        Select Case e.KeyData
            Case Keys.F2
                Dim i As Integer = grdPOIList.CurrentCellAddress.Y
                ' Y is -1 when the grid has no current cell.
                If i = -1 Then Return
                Dim f As SectionRow = TryCast(grdPOIList.Rows(i), SectionRow)
                If f IsNot Nothing Then
                    Dim s As RenraRia.Dialog.Routinen.Controls.Grid.Section = DirectCast(grdPOIList.Rows(i), SectionRow).Section
                    Using locC As New DlgGridSectionHeaderEdit(grdPOIList, grdPOIList.Rows(i), s.Name, s.HeaderRow.ForeColor, s.HeaderRow.BackColor)
                        Try
                            ' The handler is attached only for the lifetime of the modal dialog
                            ' and is detached in Finally, so it is removed even when ShowDialog
                            ' throws.
                            AddHandler locC.Result, AddressOf SectionHeaderEdit_Result
                            locC.ShowDialog(Me)
                        Finally
                            RemoveHandler locC.Result, AddressOf SectionHeaderEdit_Result
                        End Try
                    End Using
                    s = Nothing
                    ' Marking the key as handled and suppressed stops the grid from also starting
                    ' a cell edit for F2.
                    e.Handled = True
                    e.SuppressKeyPress = True
                End If
        End Select
    End Sub

#If False Then ' repeat: declared in another file of this class
    ''' <summary>
    ''' Excluded from compilation by the enclosing #If False block. Applies the dialog's name and
    ''' colors to the section that owns the row, and Finally resumes the layout even after the early
    ''' return for a Nothing row.
    ''' </summary>
    Private Sub SectionHeaderEdit_Result(ByVal grid As DataGridView, ByVal row As DataGridViewRow, ByVal headerText As String, ByVal headerForeColor As System.Drawing.Color, ByVal headerBackColor As System.Drawing.Color)
        Dim g As WPSectionGrid = CType(grid, WPSectionGrid)
        Try
            g.SuspendLayout()
            If row Is Nothing Then Return
            Dim f As RenraRia.Dialog.Routinen.Controls.Grid.Section = g.GetSectionOfRow(row)
            With f
                .HeaderRow.ForeColor = headerForeColor
                .HeaderRow.BackColor = headerBackColor
                .Name = headerText
            End With
            dnl()
        Finally
            g.ResumeLayout()
        End Try
    End Sub
#End If

    ''' <summary>
    ''' _LoadingData is set while the form builds its controls, so programmatic value changes made
    ''' then do not mark the list dirty.
    ''' </summary>
    Private Sub GrdPOIList_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles grdPOIList.CellValueChanged
        If Not Me._LoadingData Then MarkDirty()
    End Sub
    ''' <summary>
    ''' Copies the clicked row into the editor fields. When either coordinate editor holds unsaved
    ''' edits, nothing is overwritten, and only the edit button follows whether a row was hit.
    ''' </summary>
    Private Sub ShowSelectedPOI(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        If Me.geoLatitude.Dirty OrElse Me.geoLongitude.Dirty Then
            If e.RowIndex = -1 Then
                Me.btnPOIEdit.Enabled = False
            Else
                Me.btnPOIEdit.Enabled = True
            End If
            Return
        End If
        ' The header row (index -1) and section rows carry no waypoint, so the editors are reset
        ' and the action buttons are disabled.
        If e.RowIndex = -1 OrElse TypeOf (grdPOIList.Rows(e.RowIndex)) Is SectionRow Then
            Me.txtPOI.Clear()
            Me.numHeight.Value = 0
            Me.numRadius.Value = 0
            Me.geoLatitude.Value = New RenraRia.Types.Latitude
            Me.geoLongitude.Value = New RenraRia.Types.Longitude
            Me.cmbPriority.Text = qi.gdo("")
            Me.btnSetGPS.Enabled = False
            Me.btnSerialSet.Enabled = False
            Me.btnSearchSet.Enabled = False
            Me.btnPOIEdit.Enabled = False
            Return
        End If
        Dim r As DataGridViewRow = grdPOIList.Rows(e.RowIndex)
        ' Cells are read by position: name, latitude, longitude, height, radius, priority. TryCast
        ' leaves a coordinate as Nothing when its cell holds another type.
        Me.txtPOI.Text = CStr(r.Cells(0).Value)
        Me.geoLatitude.Value = TryCast(r.Cells(1).Value, RenraRia.Types.Latitude)
        Me.geoLongitude.Value = TryCast(r.Cells(2).Value, RenraRia.Types.Longitude)
        Me.numHeight.Value = CDec(r.Cells(3).Value)
        Me.numRadius.Value = CDec(r.Cells(4).Value)
        Dim prio As Integer = CInt(r.Cells(5).Value)
        Dim found As Boolean = False
        ' The priority is shown through the combo item whose Value equals it; a value with no
        ' item, say 7, is shown as the plain number.
        For Each g As POI.ComboboxItem In Me.cmbPriority.Items
            If g.Value = prio Then
                found = True
                Me.cmbPriority.Text = g.Text
                Me.cmbPriority.SelectedItem = g
                Exit For
            End If
        Next
        If Not found Then Me.cmbPriority.Text = CStr(prio)
        Me.btnSetGPS.Enabled = True
        Me.btnSerialSet.Enabled = True
        Me.btnSearchSet.Enabled = True
        Me.btnPOIEdit.Enabled = True
        r = Nothing
    End Sub
    ''' <summary>
    ''' Cancels the context menu when the cursor is over a section row. Elsewhere, including empty
    ''' grid space where no row is found, the menu opens. The strip's screen location is converted
    ''' to grid coordinates first.
    ''' </summary>
    Private Sub GridContextMenu_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles grdContextMenu.Opening
        Dim pointInGrid As Point = grdPOIList.PointToClient(DirectCast(sender, ContextMenuStrip).Location)
        ' Get row or section under cursor
        Dim r As DataGridViewRow = grdPOIList.GetRowAtPoint(pointInGrid)
        If Not TypeOf (r) Is SectionRow Then Return
        e.Cancel = True
    End Sub

#Region "Structures, Classes, ..."
    ''' <summary>
    ''' ToString returns Text, so the combo box displays the caption while Value keeps the numeric
    ''' priority.
    ''' </summary>
    Public Class ComboboxItem
        Public Text As String
        Public Value As Integer
        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    ''' <summary>
    ''' Orders locations by ascending Distance, both through the IComparer implementation and
    ''' through the Shared Compare, which fits a Comparison delegate. For distances 3.2 and 5.0 the
    ''' result is -1, and equal distances give 0.
    ''' </summary>
    Private Class LocationDistance
        Implements IComparer(Of LocationDistance)

        Public Location As String
        Public Distance As Double = 0.0

        Public Sub New()
        End Sub

        Public Sub New(ByVal locationName As String, ByVal distanceValue As Double)
            Location = locationName
            Distance = distanceValue
        End Sub

        Public Function ICompare(ByVal x As LocationDistance, ByVal y As LocationDistance) As Integer Implements IComparer(Of LocationDistance).Compare
            If x.Distance < y.Distance Then
                Return -1
            ElseIf x.Distance > y.Distance Then
                Return 1
            End If
            Return 0
        End Function

        Public Shared Function Compare(ByVal x As LocationDistance, ByVal y As LocationDistance) As Integer
            If x.Distance < y.Distance Then
                Return -1
            ElseIf x.Distance > y.Distance Then
                Return 1
            End If
            Return 0
        End Function
    End Class

    Private Delegate Sub VoidDelegate()
#End Region

End Class
