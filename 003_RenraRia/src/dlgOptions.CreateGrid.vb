#Region " Imports "

Imports RenraRia.Dialog.Routinen
Imports RenraRia.Dialog.Routinen.Controls
Imports RenraRia.Picture.JPEG

#End Region

Partial Public Class dlgOptions
    Inherits Form
    Implements RenraRia.Localization.ILocalizationResource

    ''' <summary>
    ''' Builds the options grid one section at a time: header colours first, then rows bound to an
    ''' INI section and key. It then fills the favourite list, history list, server tree, code-set
    ''' grid and program grid from the same property file. INI sections are created on the way when
    ''' absent.
    ''' </summary>
    Public Sub CreateGrid()
        Dim oSection As Grid.Section
        Dim oRows As Grid.RowCollection
        Dim oINISection As INI.Section

        ' Grid sections are keyed by the INI section constant and captioned from _Resources. Every
        ' caption below is looked up by a fixed index into that array.
        oSection = DataMisc.Sections.Add(INI_SECTION_GENERAL, _Resources(0))

        With oSection.HeaderRow
            .ForeColor = Color.Black
            .BackColor = Color.WhiteSmoke
            .Text3D = Graphics.Text3DDirection.LowerRight
        End With

        oRows = oSection.Rows
        ' The General section is read from the file itself. If it is absent, it is added and
        ' fetched again, so the rows below are bound to a real section.
        oINISection = _oINI.Item(INI_SECTION_GENERAL, True)
        If oINISection Is Nothing Then
            _oINI.SectionAdd(INI_SECTION_GENERAL, True)
            oINISection = _oINI.Item(INI_SECTION_GENERAL, True)
        End If

        oRows.Add(CreateBoolEntry(_Resources(1), oINISection, INI_GENERAL_RemSelAfterExec, True))
        oRows.Add(CreateBoolEntry(_Resources(2), oINISection, INI_GENERAL_UpdateModifiedDateTime, True))
        oRows.Add(CreateNumEntry(_Resources(3), oINISection, INI_GENERAL_Interval, 10, 120, 10, 30))
        ' The key name is prefixed with Application.ProductName. The row is bound to _oSection,
        ' the property section passed to the constructor, not to the General section of _oINI,
        ' although it appears under the General header.
        oRows.Add(CreateNumEntry(_Resources(4), _oSection, Application.ProductName & INI_SECTION_ICONSIZELIMIT, 32, 64, 32, 32))

        oSection = DataMisc.Sections.Add(INI_SECTION_COLORCODING, _Resources(5))

        With oSection.HeaderRow
            .ForeColor = Color.Black
            .BackColor = Color.White
            .Text3D = Graphics.Text3DDirection.LowerRight
        End With

        oRows = oSection.Rows
        ' All colour-coding rows store into _oSection rather than into a section looked up in
        ' _oINI.
        oRows.Add(CreateColorEntry(_Resources(6), _oSection, INI_COLORCODING_CheckedOut, Color.Gold))
        oRows.Add(CreateNumEntry(_Resources(7), _oSection, INI_COLORCODING_CheckedOutDays, 1, 10, 1, 6))
        oRows.Add(CreateColorEntry(_Resources(8), _oSection, INI_COLORCODING_Modified, Color.LightSteelBlue))
        oRows.Add(CreateColorEntry(_Resources(9), _oSection, INI_COLORCODING_CheckedIn, Color.SteelBlue))
        oRows.Add(CreateColorEntry(_Resources(10), _oSection, INI_COLORCODING_KeptFromMerge, Color.DarkRed))
        oRows.Add(CreateBoolEntry(_Resources(11), _oSection, INI_COLORCODING_ColorFullRow, True))
        oRows.Add(CreateBoolEntry(_Resources(12), _oSection, INI_COLORCODING_ColorFullRowOneColor, True))

        _oINI.SectionAddIfNotExist(INI_SECTION_SETTINGS, True) ' a fresh settings file lacks it
        Dim oSettingsSection As INI.Section = _oINI.Item(INI_SECTION_SETTINGS, True)

        Try
            oSection = DataMisc.Sections.Add(INI_SECTION_SETTINGS, _Resources(13))

            With oSection.HeaderRow
                .ForeColor = Color.White
                .BackColor = Color.DeepSkyBlue
                .Text3D = Graphics.Text3DDirection.UpperLeft
            End With

            oRows = oSection.Rows
            ' Settings rows write to two places: the first two flags go to _oSection, and the rest
            ' go to the file's Settings section fetched above.
            oRows.Add(CreateBoolEntry(_Resources(14), _oSection, INI_SETTINGS_SkipFilePattern, False))
            oRows.Add(CreateBoolEntry(_Resources(15), _oSection, INI_SETTINGS_SkipExifNotSupported, False))
            oRows.Add(CreateBoolEntry(_Resources(16), oSettingsSection, INI_SETTINGS_Overwrite_DB, True))
            ' The default path is built with IO.Path.Combine under AppFunctions.PropertyPath(), so
            ' it follows the property folder.
            oRows.Add(CreatePathEntry(_Resources(17), oSettingsSection, INI_SETTINGS_DB_Path, _
                                      IO.Path.Combine(AppFunctions.PropertyPath(), INI_SETTINGS_DB_Path_Default)))
            oRows.Add(CreatePathEntry(_Resources(18), oSettingsSection, INI_SETTINGS_HTML_Path, _
                                      IO.Path.Combine(AppFunctions.PropertyPath(), INI_SETTINGS_HTML_Path_Default)))
            oRows.Add(CreateBoolEntry(_Resources(19), oSettingsSection, INI_SETTINGS_HTML_ToFile, True))
        Finally
            oSettingsSection = Nothing
        End Try

        oSection = DataMisc.Sections.Add(INI_SECTION_LOCATION, _Resources(20))

        With oSection.HeaderRow
            .ForeColor = Color.Black
            .BackColor = Color.Silver
            .Text3D = Graphics.Text3DDirection.LowerRight
        End With

        oRows = oSection.Rows
        oRows.Add(CreateNumEntry(_Resources(21), _oSection, Application.ProductName & INI_SECTION_LOCATION_MAXLIST, -1, 8, 1, -1))
        ' The excluded list is comma separated; both the stored value and the list of allowed
        ' values use ',' as the separator.
        oRows.Add(CreateCSLEntry(_Resources(22), _oSection, INI_SECTION_LOCATION_EXCLUDED, CChar(","), INI_SECTION_LOCATION_EXCLUDED_Default, INI_SECTION_LOCATION_EXCLUDED_Array.Split(CChar(","))))
        oRows.Add(CreateBoolEntry(_Resources(23), _oSection, INI_SECTION_LOCATION_SEARCHWITPATTERN, True))
        oRows.Add(CreateComboEntry(_Resources(24), _oSection, INI_SECTION_LOCATION_SORT, INI_SECTION_LOCATION_SORT_Default, INI_SECTION_GENERAL_SORT_Array.Split(CChar(","))))
        oRows.Add(CreateBoolEntry(_Resources(25), _oSection, (Application.ProductName & INI_SECTION_LOCATION_ACTSAVEADDTOFAVORITE), True))

        Dim oSectionRugpat As INI.Section

        ' A NullReferenceException from a missing section is caught and ignored. Any rows after
        ' the failing call in this block are then left out of the grid.
        Try
            _oINI.SectionAdd(INI_SECTION_FAVORITE, True)
            oSectionRugpat = _oINI.Item(INI_SECTION_FAVORITE, True)
            ' The Note key is created empty before its row is bound, so a fresh file has it; the
            ' Station and Password keys get no such step.
            If Not oSectionRugpat.KeyExists(INI_SECTION_FAVORITE_NOTE) Then oSectionRugpat.KeyAdd(INI_SECTION_FAVORITE_NOTE, "", "")

            oRows.Add(CreateBoolEntry(_Resources(26), oSectionRugpat, INI_SECTION_FAVORITE_NOTE, True))
            oRows.Add(CreateBoolEntry(_Resources(27), oSectionRugpat, INI_SECTION_FAVORITE_STATION, True))
            oRows.Add(CreateBoolEntry(_Resources(28), oSectionRugpat, INI_SECTION_FAVORITE_PASSWORD, False))

            ' The FTP image flag is stored in its own section but shown under the Location header,
            ' because oRows still points at that grid section.
            _oINI.SectionAdd(INI_SECTION_GENERAL_FTPIMG, True)
            oSectionRugpat = _oINI.Item(INI_SECTION_GENERAL_FTPIMG, True)
            oRows.Add(CreateBoolEntry(_Resources(29), oSectionRugpat, INI_GENERAL_FTPIMG, False))
        Catch ex As NullReferenceException
        Finally
            oSectionRugpat = Nothing
        End Try

        '###

        oSection = DataMisc.Sections.Add(INI_SECTION_THUMBNAIL, _Resources(92))

        With oSection.HeaderRow
            .ForeColor = Color.Black
            .BackColor = Color.Orange
            .Text3D = Graphics.Text3DDirection.LowerRight
        End With

        oRows = oSection.Rows
        Try
            _oINI.SectionAdd(INI_SECTION_THUMBNAIL, True)
            oSectionRugpat = _oINI.Item(INI_SECTION_THUMBNAIL, True)
            ' The upper bound is the CPU count and the default is one less, floored at 1. With 8
            ' CPUs the range ends at 8 and the default is 7; with 1 CPU, Math.Max keeps the
            ' default at 1 instead of 0.
            oRows.Add(CreateNumEntry(_Resources(93), oSectionRugpat, INI_GENERAL_THUMBNAILCPUCPUCOUNT, -1, Thumbnail.Manager.CPUCount, 1, Math.Max(1, Thumbnail.Manager.CPUCount - 1)))
        Catch ex As NullReferenceException
        Finally
            oSectionRugpat = Nothing
        End Try

        oSection = DataMisc.Sections.Add(INI_SECTION_IMPORT, _Resources(30))

        With oSection.HeaderRow
            .ForeColor = SystemColors.InfoText
            .BackColor = SystemColors.Info
            .Text3D = Graphics.Text3DDirection.LowerRight
        End With

        oRows = oSection.Rows
        oRows.Add(CreateNumEntry(_Resources(31), _oSection, INI_IMPORT_BLOCKSIZE, 500, 30000, 500, 5000))

        '###

        oSection = DataMisc.Sections.Add(INI_SECTION_ENCODE, _Resources(85))

        With oSection.HeaderRow
            .ForeColor = Color.Black
            .BackColor = Color.Gold
            .Text3D = Graphics.Text3DDirection.LowerRight
        End With

        oRows = oSection.Rows
        _oINI.SectionAddIfNotExist(INI_SECTION_ENCODE, True) ' a fresh settings file lacks it
        ' The choices are all eJPEGCodec member names, with JPEGTurbo as the default; each of
        ' these rows fetches the Encode section again by name.
        oRows.Add(CreateComboEntry(_Resources(86), _oINI.Item(INI_SECTION_ENCODE, True), INI_ENCODE_JPEGCODEC, eJPEGCodec.JPEGTurbo.ToString, [Enum].GetNames(GetType(eJPEGCodec))))
        oRows.Add(CreateBoolEntry(_Resources(87), _oINI.Item(INI_SECTION_ENCODE, True), INI_ENCODE_OVERWRITE, False))
        oRows.Add(CreateBoolEntry(_Resources(88), _oINI.Item(INI_SECTION_ENCODE, True), INI_ENCODE_RENAME, False))
        oRows = Nothing

        '###

        Try
            _oINI.SectionAdd(INI_SECTION_FAVORITE, True)
            oINISection = _oINI.Item(INI_SECTION_FAVORITE, True)

            ' Every value in the Favorite section becomes a list item, in the order Values()
            ' returns them.
            lstFavorite.Items.AddRange(oINISection.Values())
            oINISection = Nothing

            _oINI.SectionAdd(INI_SECTION_HISTORY, True)
            oINISection = _oINI.Item(INI_SECTION_HISTORY, True)

            Dim oKeys As INI.Key() = oINISection.KeyFind(INI_SECTION_HISTORY, False)

            lstHistory.BeginUpdate()
            ' When KeyFind returns an empty array, GetUpperBound(0) is -1 and the loop does not
            ' run.
            For i As Integer = 0 To oKeys.GetUpperBound(0)
                lstHistory.Items.Add(oKeys(i).Value)
            Next
            lstHistory.EndUpdate()

            _oINI.SectionAddIfNotExist(INI_SECTION_SERVER, True) ' a fresh settings file lacks it
            oINISection = _oINI.Item(INI_SECTION_SERVER, True)

            ' Each root name identifies one server entry. Its Type and Server_IP keys are read by
            ' appending suffixes to that name.
            Dim oNames As String() = oINISection.KeyObjectRootNameArray(INI_SECTION_SERVER)

            Try
                Dim inASCII As Boolean
                Dim sProtocol, sServer As String
                Dim oNode0, oNode1 As TreeNode
                Dim i As Integer

                treeServer.BeginUpdate()
                treeServer.Nodes.Clear()

                For iIndex As Integer = 0 To oNames.Length - 1
                    sProtocol = oINISection.KeyExt(oNames(iIndex) & INI_SECTION_SERVER_Type).Trim.ToUpper
                    sServer = oINISection.KeyExt(oNames(iIndex) & INI_SECTION_SERVER_Server_IP).Trim.ToUpper

                    ' An entry with neither a protocol nor a server is ignored. One with only a
                    ' protocol still gets its protocol node below.
                    If String.IsNullOrEmpty(sProtocol) AndAlso String.IsNullOrEmpty(sServer) Then Continue For

                    inASCII = False

                    ' Protocol nodes stay in ascending order: a new node is inserted before the
                    ' first node whose name compares greater, or appended otherwise. With FTP and
                    ' SFTP present, HTTP goes in at index 1.
                    If Not treeServer.Nodes.ContainsKey(sProtocol) Then
                        oNode0 = New TreeNode With {.Name = sProtocol, .Text = sProtocol}

                        For i = 0 To treeServer.Nodes.Count - 1
                            If treeServer.Nodes(i).Name > sProtocol Then
                                treeServer.Nodes.Insert(i, oNode0)
                                inASCII = True
                                Exit For
                            End If
                        Next
                        If inASCII = False Then treeServer.Nodes.Add(oNode0)
                    Else
                        oNode0 = treeServer.Nodes(sProtocol)
                    End If

                    ' The protocol node exists at this point; a blank server stops here and leaves
                    ' the protocol without children.
                    If String.IsNullOrEmpty(sServer) Then Continue For

                    ' Servers are compared after Trim and ToUpper, so a repeated server under the
                    ' same protocol is added once.
                    If oNode0.Nodes.ContainsKey(sServer) Then Continue For

                    oNode1 = New TreeNode With {.Name = sServer, .Text = sServer}
                    inASCII = False

                    ' Same ordered insertion as for protocols, one level down.
                    For i = 0 To oNode0.Nodes.Count - 1
                        If oNode0.Nodes(i).Name > sServer Then
                            oNode0.Nodes.Insert(i, oNode1)
                            inASCII = True
                            Exit For
                        End If
                    Next
                    If inASCII = False Then oNode0.Nodes.Add(oNode1)
                Next
            Finally
                ' EndUpdate sits in Finally so the tree resumes painting even if reading an entry
                ' throws.
                treeServer.EndUpdate()
            End Try

            oINISection = Nothing
        Finally
            oINISection = Nothing
        End Try

        ReadINIPath()
        _oIPTCReplace = New INI.FileBase(AppFunctions.PropertyPath() & INI_FILE_IPTCREPLACEMENT)
        InitIPTCData()

        Try
            _oINI.SectionAddIfNotExist(INI_SECTION_PROGRAMS, True)
            oINISection = _oINI.Item(INI_SECTION_PROGRAMS, True)
            ' Column 2 holds the integer code, right-aligned and typed Integer so that edits parse
            ' as numbers.
            dgvCodeSet.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            dgvCodeSet.Columns(2).ValueType = GetType(Integer)

            Dim oNames As INI.Key() = oINISection.KeyFind(INI_SECTION_PROGRAMS, False)
            Dim oProgCodes As INI.Key()
            Dim sType As String
            Dim oRow As DataGridViewRow
            Dim oCell As DataGridViewCell

            Try
                For iIndex As Integer = 0 To oNames.GetUpperBound(0)
                    ' Each program key name, stripped of the metacode-id marker, is the search
                    ' term for that program's own keys, which together fill one row.
                    oProgCodes = oINISection.KeyFind(Replace(oNames(iIndex).Name, INI_SECTION_PROGRAMS_METACODEID, ""), False)

                    oRow = New DataGridViewRow

                    ' Four empty text cells are created first, so the Select Case below can fill
                    ' them in any order.
                    For iCell As Integer = 0 To 3
                        oCell = New DataGridViewTextBoxCell
                        oRow.Cells.Add(oCell)
                    Next

                    For iPList As Integer = 0 To oProgCodes.GetUpperBound(0)
                        Try
                            ' The type is the second dot-separated part of the name, lower-cased;
                            ' for example, 'A.B.C' gives 'b'. Names without a dot throw on index 1
                            ' and are skipped.
                            sType = oProgCodes(iPList).Name.Split(CChar("."))(1).ToLower
                        Catch
                            Continue For
                        End Try

                        ' An INT key fills column 2, PERC fills 1, STR fills 0 and CODENAME fills
                        ' 3; keys of any other type are ignored.
                        Select Case sType
                            Case INI_SECTION_METACODEID_INT
                                Try
                                    ' A value that CInt cannot convert leaves column 2 empty
                                    ' instead of dropping the row.
                                    oRow.Cells(2).Value = CInt(oProgCodes(iPList).Value)
                                Catch
                                End Try

                            Case INI_SECTION_METACODEID_PERC
                                oRow.Cells(1).Value = oProgCodes(iPList).Value

                            Case INI_SECTION_METACODEID_STR
                                oRow.Cells(0).Value = oProgCodes(iPList).Value

                            Case INI_SECTION_METACODEID_CODENAME
                                oRow.Cells(3).Value = oProgCodes(iPList).Value
                        End Select
                    Next

                    dgvCodeSet.Rows.Add(oRow)
                Next
            Finally
                oNames = Nothing
                oProgCodes = Nothing
                oRow = Nothing
            End Try
        Finally
            oINISection = Nothing
        End Try

        InitXMPData()
        InitAddressData()

        Try
            ' Same fetch, add and fetch-again pattern as for General, so a missing Query section
            ' still gives a section to search.
            oINISection = _oINI.Item(INI_SECTION_QUERY, True)
            If oINISection Is Nothing Then
                _oINI.SectionAdd(INI_SECTION_QUERY, True)
                oINISection = _oINI.Item(INI_SECTION_QUERY, True)
            End If

            ' Each key found holds the script shown in column 2. Its name, with the query prefix
            ' removed, is the prefix for that query's related keys.
            Dim oKeys As INI.Key() = oINISection.KeyFind(INI_SECTION_QUERY, True)
            Dim sPrefix As String

            dgvPrograms.SuspendLayout()

            For index As Integer = 0 To oKeys.GetUpperBound(0)
                sPrefix = Replace(oKeys(index).Name, INI_SECTION_QUERY_PREFIX, "")

                Dim iRow As Integer = dgvPrograms.Rows.Add()
                Dim oRow As DataGridViewRow = dgvPrograms.Rows.Item(iRow)

                oRow.Cells.Item(0).Value = oINISection.KeyExt(sPrefix & INI_SECTION_QUERY_NAME, oKeys(index).Value)
                oRow.Cells.Item(1).Value = oINISection.KeyExt(sPrefix & INI_SECTION_QUERY_ASSIGNEDNAME, oKeys(index).Value)
                oRow.Cells.Item(2).Value = oKeys(index).Value
                oRow.Cells.Item(3).Value = INI_SECTION_QUERY_SCRIPT
                oRow.Cells.Item(4).Value = oINISection.KeyExt(sPrefix & INI_SECTION_QUERY_SEARCH_METAID)
                ' The tooltips put the key suffix into resource captions 32 and 33.
                oRow.Cells.Item(4).ToolTipText = String.Format(_Resources(32), INI_SECTION_QUERY_SEARCH_METAID)
                oRow.Cells.Item(5).Value = oINISection.KeyExt(sPrefix & INI_SECTION_QUERY_SEARCH_META)
                oRow.Cells.Item(5).ToolTipText = String.Format(_Resources(33), INI_SECTION_QUERY_SEARCH_META)
                oRow.Cells.Item(6).Value = oINISection.KeyExt(sPrefix & INI_SECTION_QUERY_SEARCH_EXTERN)
                ' Stored numbers become checkbox values: any nonzero value gives True and 0 gives
                ' False.
                oRow.Cells.Item(7).Value = (CInt(oINISection.KeyExt(sPrefix & INI_SECTION_QUERY_SEARCH_JUST_DIR)) <> 0)
                oRow.Cells.Item(8).Value = (CInt(oINISection.KeyExt(sPrefix & INI_SECTION_QUERY_SEARCH_BACKSIDE)) <> 0)

                oRow = Nothing
            Next

            dgvPrograms.ResumeLayout()
        Finally
            oINISection = Nothing
        End Try
    End Sub

End Class
