' Sets up the external-programs grid of the options dialog and declares the index used to look up
' its localized strings. When a row is added, each cell of that row gets a tooltip taken from
' _Resources through ResourceIndex, and cell 3 gets the value CSLDefEx. Rows are deleted through
' the button, and moved through the up/down buttons or Ctrl+Up/Ctrl+Down, both of which call the
' same MoveUp/MoveDn helpers.
Imports Accord.Vision.Detection
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.Win32
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports RenraRia.Dialog.Routinen
Imports RenraRia.IxteRio
Imports RenraRia.IxteRio.QuickInfo
Imports RenraRia.IxteRio.Routinen

''' <summary>
''' IxteRio Options (Settings) Dialog Box
''' </summary>
Partial Public Class dlgOptions
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource

    ''' <summary>
    ''' Externe Programme
    ''' </summary>
    Private Sub dgvPrograms_RowsAdded(sender As Object, e As System.Windows.Forms.DataGridViewRowsAddedEventArgs) Handles dgvPrograms.RowsAdded
        ' In Tool Tip Bereich jedere Cell ableden

        With DirectCast(sender, System.Windows.Forms.DataGridView).Rows(e.RowIndex)
            ' The cell indices 0 to 8 fix the column order, so reordering the grid's columns would
            ' show these tooltips on the wrong cells. Only the row at e.RowIndex is set here, even
            ' if e.RowCount reports more rows.
            .Cells(0).ToolTipText = _Resources(ResourceIndex.ProgRowAddProgramName)
            .Cells(1).ToolTipText = _Resources(ResourceIndex.ProgRowAddProgramDescription)
            .Cells(2).ToolTipText = _Resources(ResourceIndex.ProgRowAddProgramPath)
            ' Besides its tooltip, the select-path cell gets the CSLDefEx value, so each new row
            ' shows that content in column 3.
            .Cells(3).Value = CSLDefEx
            .Cells(3).ToolTipText = _Resources(ResourceIndex.ProgRowAddProgramSelect)
            ' String.Format passes Environment.NewLine as argument {0}, so each {0} in the
            ' resource text becomes a line break in the tooltip. The same happens for cell 5.
            .Cells(4).ToolTipText = String.Format(_Resources(ResourceIndex.ProgRowAddParameter), Environment.NewLine)
            .Cells(5).ToolTipText = String.Format(_Resources(ResourceIndex.ProgRowAddParameterClipboard), Environment.NewLine)
            .Cells(6).ToolTipText = _Resources(ResourceIndex.ProgRowAddParamterSeparator)
            .Cells(7).ToolTipText = _Resources(ResourceIndex.ProgRowAddSaveMetaData)
            .Cells(8).ToolTipText = _Resources(ResourceIndex.ProgRowAddWait)
        End With
    End Sub

    ''' <summary>
    ''' Removes every selected program row except the uncommitted new row.
    ''' </summary>
    Private Sub btnDelProgram_Click(sender As System.Object, e As System.EventArgs) Handles btnDelProgram.Click
        ' Ausgewählte Zeilen löschen

        With dgvPrograms.SelectedRows
            ' Walks the selection from last to first. Removing an entry from the grid also removes
            ' it from SelectedRows, so the entries that remain still sit at lower positions. For
            ' example, with 3 selected rows the loop visits i = 2, 1, 0.
            For i As Integer = .Count - 1 To 0 Step -1
                ' The uncommitted new row cannot be removed through Rows.RemoveAt, so it is
                ' skipped even when it is selected.
                If Not .Item(i).IsNewRow Then dgvPrograms.Rows.RemoveAt(.Item(i).Index)
            Next i
        End With
    End Sub

    Private Sub btnProgramUp_Click(sender As System.Object, e As System.EventArgs) Handles btnProgramUp.Click
        ' The move logic lives in the shared helper, so the button and the keyboard shortcut
        ' behave the same way.
        DataGridView.MoveUp(dgvPrograms)
    End Sub

    Private Sub btnProgramDn_Click(sender As System.Object, e As System.EventArgs) Handles btnProgramDn.Click
        DataGridView.MoveDn(dgvPrograms)
    End Sub

    ''' <summary>
    ''' Keyboard shortcut for moving the current program row, as an alternative to the up/down
    ''' buttons.
    ''' </summary>
    Private Sub dgvPrograms_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles dgvPrograms.KeyDown
        ' Programm Zeile leicht nach oben oder unten bewegen

        Select Case e.KeyData
            ' KeyData holds the key plus all modifiers and is compared exactly. Ctrl+Up matches,
            ' but Ctrl+Shift+Up or a plain Up arrow does not, so those keep the grid's default
            ' handling.
            Case Keys.Control Or Keys.Up
                DataGridView.MoveUp(dgvPrograms)
            Case Keys.Control Or Keys.Down
                DataGridView.MoveDn(dgvPrograms)
        End Select
    End Sub

    ''' <summary>
    ''' Sprache und Ausgabezeichensatz
    ''' </summary>
    Public Structure CSLEntry
        ''' <summary>
        ''' Keeps a separator character together with the list of string values it goes with.
        ''' </summary>
        Dim Seperator As Char
        Dim Values() As String
    End Structure

    ''' <summary>
    ''' Index of Resource Array of strings
    ''' </summary>
    Public Enum ResourceIndex
        ''' <summary>
        ''' Each member's explicit number is its position in the _Resources string array, so the
        ''' array must hold its strings in this same order. A new entry needs both a new number here
        ''' and a string at that position, or lookups such as
        ''' _Resources(ResourceIndex.ProgRowAddWait) return the wrong text.
        ''' </summary>
        GridDefaultsHeaderGeneralProgramProperties = 0
        GridDefaultsRowPropertyAutoLoad = 1
        GridDefaultsRowPropertyAutoSave = 2
        GridDefaultsRowPorpertyAutoSaveDelay = 3
        GridDefaultsRowPropertyMAPIBitWidth = 4
        GridMiscHeaderGeneralDialogElements = 5
        GridMiscRowToolStripActiveButton = 6
        GridMiscRowSplitterWidth = 7
        GridMiscRowSplitterColor = 8
        GridMiscRowSplitterHotColor = 9
        GridMiscRowSplitterParkColor = 10
        GridMiscRowGridRowMouseLine = 11
        GridMiscRowMouseHeaderLineCollapse = 12
        GridIPTCHeaderIPTCDialogElements = 13
        GridIPTCRowCaptionAbstractWordWrap = 14
        GridIPTCRowSpecialInstructionsWordWrap = 15
        GridIPTCRowKeywordsSort = 16
        GridIPTCRowKeywordsFavoriteFile = 17
        GridIPTCRowSubjectReferenceFile = 18
        GridIPTCRowSupplementalCategoriesSort = 19
        GridFileHeaderFileView = 20
        GridFileRowThreadCount = 21
        GridFileRowDetailView = 22
        GridFileRowOwnFilePropertyDialog = 23
        GridFileRowSorting = 24
        GridFileRowTrash = 25
        GridFileRowDirLoadLastPath = 26
        GridFileRowDirFavoriteSwitchButton = 27
        GridFileRowDirFavoriteInputField = 28
        GridFileRowNetworkUseServerList = 29
        GridToolTipsHeader = 30
        GridToolTipsRowViewTime = 31
        ''' <summary>
        ''' From here the grid-row groups end, and the members index tooltips, message boxes and
        ''' titles for other parts of the dialog.
        ''' </summary>
        ProgramCells4ToolTipText = 32
        ProgramCells5ToolTipText = 33
        VCardAddNewEntry = 34
        IPTCRowReplaceActive = 35
        IPTCRowReplaceDelimiter = 36
        IPTCRowReplaceActiveFields = 37
        IPTCRowReplaceActiveSection = 38
        MsgBoxNewStartQuestion = 39
        MsgboxNewStartTitle = 40
        ExploreINIPath_FBD_Description = 41
        MsgBoxErrorCopyPropertyError = 42
        MsgBoxErrorCopyPropertyErrorTitle = 43
        MsgBoxOverrideDestinationFile = 44
        INILinkDescription = 45
        RestoreStandardCodesetsEditList = 46
        RestoreStandardCodesetsMsgBoxReplaceQuestion = 47
        RestoreStandardCodesetsMsgBoxReplaceQuestionTitle = 48
        MsgBoxCodeSetValidating = 49
        MsgBoxCodeSetEmptyCellMustNotEmpty = 50
        MsgBoxCodeSetQuestionLeaveCell = 51
        MsgBoxCodeSetEmptyCellInRowMustNotEmpty = 52
        MsgBoxCodeSetQuestionLeaveRow = 53
        MsgBoxDataErrorNumber = 54
        XMPUsedTagsAddEditListTitle = 55
        ''' <summary>
        ''' Indexes 56 to 64 are the program-grid tooltips used when a row is added, one for each
        ''' cell from 0 to 8 except cell 3's value.
        ''' </summary>
        ProgRowAddProgramName = 56
        ProgRowAddProgramDescription = 57
        ProgRowAddProgramPath = 58
        ProgRowAddProgramSelect = 59
        ProgRowAddParameter = 60
        ProgRowAddParameterClipboard = 61
        ProgRowAddParamterSeparator = 62
        ProgRowAddSaveMetaData = 63
        ProgRowAddWait = 64
        EditEntries = 65
        PropertyFile = 66
        AllFiles = 67
        TargetFileNotExist = 68
        TryCopyFileToTargetDir = 69
        PathChange = 70
        AbortAction = 71
        ToolTipChangesEntries = 72
        ToolTipRestoresDefault = 73
        ToolTipChoicePath = 74
        ToolTipClickTogglesSection = 75
        VCard3 = 76
        VCard2_1 = 77
        TitleExportVCard = 78
        ProblemByExportVCard = 79
        VCards = 80
        TitleImportVCard = 81
        VCardsNotImported = 82
        TitleNotImportedVCards = 83
        ControlFile = 84
        GridEncodingHeader = 85
        EncodingCoder = 86
        EncodingExifThumbnail = 87
        EncodingEXIFIPTC2XMP = 88
        MsgBoxAskDeleteServerListDomain = 89
        NetworkServerList = 90
        NotSpecified = 91
        GridSearchHeaderWindow = 92
        GridSearchRowTaskCount = 93
    End Enum

End Class
