Imports System.IO
Imports System.Text

Namespace INI
    Partial Public Class FileBase
        Implements RenraRia.Localization.ILocalizationResource

#Region "Deklarationen"

#End Region

#Region "Properties"
        Public Property Placeholder() As String
            Get
                If mv_aPlaceHolder.Length = 0 Then Return ""
                Return String.Join("", mv_aPlaceHolder)
            End Get
            Set
                If String.IsNullOrEmpty(Value) Then Exit Property

                Dim sTmp As String = Value
                If Len(sTmp) Mod 2 = 1 Then Value &= Right(Value, 1)

                ReDim Me.mv_aPlaceHolder(Value.Length - 1)
                For i As Integer = 0 To Me.mv_aPlaceHolder.GetUpperBound(0)
                    Me.mv_aPlaceHolder(i) = Value.Substring(i, 1)
                Next
            End Set
        End Property

        ''' <summary>
        ''' File is write protected and cannot be overwritten (true).
        ''' </summary>
        ''' <value>Enable write protection.</value>
        ''' <returns>True = write protection enabled.<para>Changing the write protection does not trigger any event, nor does it mark the file as changed.</para><para>This allows to enable write protection while saving the file.</para></returns>
        ''' <remarks></remarks>
        Public Property [ReadOnly]() As Boolean
            Get
                Return mv_bReadOnly
            End Get
            Set
                mv_bReadOnly = Value
            End Set
        End Property
#End Region

#Region "private structured settings"

#Region "Save File"
        ''' <summary>
        ''' Save file to memory.
        ''' </summary>
        ''' <returns>String variable with full file content or null/Nothing/empty string on error (see <see cref="Error"/> property).</returns>
        ''' <remarks>The content of every <see cref="Section"/> is sorted and duplicated keys (names) are removed.<para>If <see cref="Section"/> is not sorted or contains duplicated keys (names), the errors can only be repaired in the memory. This was implemented by purpose.</para></remarks>
        Public Overridable Function SaveToMemory() As String
            Dim sb As StringBuilder = New StringBuilder()

            For il As Integer = 0 To Me._aSections.Count - 1
                Dim wpSection As Section = Me._aSections(il)

                If String.IsNullOrEmpty(wpSection.Name) Then
                    ' default
                Else
                    sb.Append(vbNewLine)
                    sb.Append("[" & wpSection.Name & "]")
                End If

                For i As Integer = 0 To wpSection.Count - 1
                    sb.Append(vbNewLine & JoinLine(wpSection.Key(i)))
                Next

                ' IsChanged-Flag wieder freigeben (sonst muss beim Neueinlesen nichts speichern markiert werden)
                wpSection.IsChanged = False
                wpSection = Nothing
            Next

            If sb.Length >= 2 Then sb.Remove(0, 2)

            Return sb.ToString()
        End Function


        ''' <summary>
        ''' Save file to memory and return it in a <see cref="MemoryStream"/>.
        ''' </summary>
        ''' <returns>
        ''' On success a <see cref="MemoryStream"/> which contains the whole INI file.
        ''' <para>On error (see also <see cref="Error"/> property) an empty <see cref="MemoryStream"/> is returned.</para>
        ''' </returns>
        ''' <remarks>Suitable Stream for WindowsAPICodePack, after saving the content to the stream it should be closed.</remarks>
        Public Overridable Function SaveToStream() As System.IO.MemoryStream
            Dim bEncoded() As Byte
            Static SAVESTREAM_STR As String = ""

            Try
                bEncoded = Encode(SaveToMemory(), mv_CodeType)
            Catch ex As Exception
                [Error].Raise(INIERR.SAVE_ERROR, _Resources(16) & ex.Message, SAVESTREAM_STR, mv_sFile)
                Return New IO.MemoryStream()
            End Try

            ' mark INI as unchanged
            Me.IsChanged = False

            Return New IO.MemoryStream(bEncoded, False)
        End Function
        ''' <summary>
        ''' Save file to disk.
        ''' </summary>
        ''' <param name="Force">True: the file is written even if nothing has changed.</param>
        ''' <returns>True: file saved or nothing to save; False: read only, no file name or write error (see <see cref="Error"/>).</returns>
        Public Overridable Function Save(Optional ByVal Force As Boolean = False) As Boolean
            If mv_bReadOnly Then
                [Error].Raise(-2147221495, _Resources(3), "", mv_sFile)
                Return False
            End If
            If String.IsNullOrEmpty(mv_sFile) Then Return False
            If Not Force AndAlso Not IsChanged Then Return True

            SyncLock _ThreadSaveSave
                Dim bData() As Byte
                Try
                    bData = Encode(SaveToMemory(), mv_CodeType)
                Catch ex As Exception
                    mv_bDirty = True
                    [Error].Raise(INIERR.SAVE_ERROR, _Resources(16) & ex.Message, "", mv_sFile)
                    Return False
                End Try

                ' the own write shall not trigger the auto load
                WatcherSuspend = True
                Try
                    IO.File.WriteAllBytes(mv_sFile, bData)
                    _FileTime = New IO.FileInfo(mv_sFile).LastWriteTime
                Catch ex As Exception
                    mv_bDirty = True
                    [Error].Raise(INIERR.SAVE_ERROR, _Resources(4) & vbNewLine & ex.Message, "", mv_sFile)
                    Return False
                Finally
                    WatcherSuspend = False
                End Try

                Me.IsChanged = False
            End SyncLock
            Return True
        End Function

        ''' <summary>
        ''' Save file with a new filename.
        ''' </summary>
        ''' 
        ''' <returns><para>True: file save success</para>
        ''' <para>False: All other cases.</para></returns>
        ''' <remarks>On error the file which the <see cref="INI.File"/> object holds is not changed.</remarks>
        Public Overridable Function SaveAs(ByVal sFile As String) As Boolean
            Dim sFileTemp As String
            Dim bIsDirtyTemp As Boolean

            sFileTemp = Me.mv_sFile
            bIsDirtyTemp = Me.IsChanged

            Try
                Me.mv_sFile = sFile
                Try
                    ' write file to disk
                    mv_bDirty = True
                    Return Save(False)

                Finally
                End Try

            Catch ex As Exception
                ' reset old values
                Me.mv_sFile = sFileTemp
                Me.mv_bDirty = bIsDirtyTemp

                Return False
            End Try

        End Function
#End Region

#End Region

#Region "Sections"
#Region "Properties"
        Public Property Section() As String
            Get
                If _ActiveSection Is Nothing Then
                    Me.Error.Raise(INIERR.ACTIVE_SECTION_OBSOLETE, _Resources(2), "", "")
                    Me.OnSectionNotFound(New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.SearchSection, Nothing))

                    Return ""
                Else
                    Return _ActiveSection.Name
                End If
            End Get
            Set(ByVal sSection As String)
                Dim SectionSearch As New Section.SectionSearch(sSection)
                _ActiveSection = _aSections.Find(AddressOf SectionSearch.ByName)
                SectionSearch = Nothing

                If _ActiveSection Is Nothing Then
                    Me.OnSectionNotFound(New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.SearchSection, sSection))

                    Me.Error.Raise(INIERR.SECTION_NOKEY, _Resources(10), "", sSection)
                End If
            End Set
        End Property
        ''' <summary>
        ''' Get or set the active section.
        ''' </summary>
        ''' 
        ''' <value>
        ''' If setting: index for the active section (first section has 0 index).
        ''' </value>
        ''' 
        ''' <returns>
        ''' If getting: the index value of the active section or -1 if no section is active.
        ''' </returns>
        ''' 
        ''' <remarks>
        ''' <para>See also <seealso cref="Section"/>.</para>
        ''' </remarks>
        ''' 
        Public Property SectionIndex() As Integer
            Get
                If _ActiveSection Is Nothing Then
                    Return -1
                End If

                Return _aSections.IndexOf(_ActiveSection)
            End Get
            Set(ByVal lIndex As Integer)
                Static SECTION_INDEX_STR As String = ""

                If lIndex < 0 Then
                    ' out of boundary
                    [Error].Raise(INIERR.SECTION_NOKEY, _Resources(19), SECTION_INDEX_STR, lIndex.ToString())
                    Exit Property
                End If

                If lIndex >= _aSections.Count Then
                    ' out of boundary
                    [Error].Raise(INIERR.SECTION_NOKEY, _Resources(20), SECTION_INDEX_STR, lIndex.ToString())
                    Exit Property
                End If

                _ActiveSection = _aSections(lIndex)
            End Set
        End Property

#End Region

#Region "Add Section"
        ''' <summary>
        ''' Add a <see cref="Section"/> to the INI file.
        ''' </summary>
        ''' 
        ''' <param name="sSection">The name of the <see cref="Section"/> to add (null/Nothing/empty string is not allowed).</param>
        ''' <param name="bActive">Optional parameter (default = True). True: set new created <see cref="Section"/> as active, False: set no <see cref="Section"/> active.</param>
        ''' 
        ''' <returns>True: <see cref="Section"/> added.
        ''' <para>False: all other cases.</para></returns>
        ''' 
        ''' <remarks>
        ''' An error occurs if <paramref name="sSection"/> is null/Nothing/empty.
        ''' <para>If <paramref name="bActive"/> = True, the <see cref="Section"/> sSection will be activated.</para>
        ''' </remarks>
        Public Function SectionAdd(ByVal sSection As String, Optional ByVal bActive As Boolean = True) As Boolean
            Dim add As Boolean = True
            Dim wpSection As Section

            ' if file is read only, break
            If mv_bReadOnly Then Return False


            If String.IsNullOrEmpty(sSection) Then
                ' Kein Sectionname angegeben
                [Error].Raise(INIERR.INVALID_SECTION_NAME, _Resources(21), "", "")
                Return False

            ElseIf SectionExists(sSection) Then
                Select Case mv_lType
                    Case INI.Typ.Standard, INI.Typ.Windows
                        add = False
                    Case INI.Typ.FixFoto
                        add = True
                End Select
            End If

            If add Then
                ' create the new section and add to the list
                wpSection = New Section([Error], Me)
                wpSection.INIType = mv_lType
                wpSection.Name = sSection
                _aSections.Add(wpSection)

                If bActive Then
                    'activate section
                    _ActiveSection = wpSection
                End If

                OnModified(New INIEventArgs(wpSection, INIEventArgs.EventAction.Create))
                Return True
            Else
                ' no action required
                If bActive Then Me.Section = sSection
                Return False
            End If
        End Function

        ''' <summary>
        ''' Add a <see cref="Section"/> to the INI file if it does not exist.
        ''' </summary>
        ''' 
        ''' <param name="sSection">The name of the <see cref="Section"/> to add.</param>
        ''' <param name="bActive">Optional parameter (default = True). True: set new created <see cref="Section"/> as active, False: set no <see cref="Section"/> active.</param>
        ''' 
        ''' <returns>True: <see cref="Section"/> added.
        ''' <para>False: all other cases.</para></returns>
        ''' 
        ''' <remarks>
        ''' If <paramref name="bActive"/> = True, the <see cref="Section"/> sSection will be activated.
        ''' </remarks>
        Public Function SectionAddIfNotExist(ByVal sSection As String, Optional ByVal bActive As Boolean = True) As Boolean
            Dim wpSection As Section

            ' if file is read only, break
            If mv_bReadOnly Then Return False


            If String.IsNullOrEmpty(sSection) Then
                ' Kein Sectionname angegeben
                [Error].Raise(INIERR.INVALID_SECTION_NAME, _Resources(21), "", "")
                Return False

            ElseIf SectionExists(sSection) Then
                If bActive Then
                    Me.Section = sSection
                End If

                Return False
            End If

            wpSection = New Section([Error], Me)
            wpSection.INIType = mv_lType
            wpSection.Name = sSection
            _aSections.Add(wpSection)

            If bActive Then
                'activate section
                _ActiveSection = wpSection
            End If

            Me.OnModified(New INIEventArgs(wpSection, INIEventArgs.EventAction.Create))

            Return True

        End Function
#End Region

#Region "Insert Section at Index"
        Public Overridable Function SectionInsert(ByVal lIndex As Integer, ByVal sSection As String, Optional ByVal bActive As Boolean = False) As Boolean
            Static INSERTINDEX_STR As String = ""
            Dim wpSection As Section
            Dim lOldIndex As Integer
            Dim wpSec As Section

            If mv_bReadOnly Then Return False

            Dim add As Boolean = True

            If String.IsNullOrEmpty(sSection) Then
                ' invalid Section Name
                [Error].Raise(INIERR.INVALID_SECTION_NAME, _Resources(21), INSERTINDEX_STR, lIndex.ToString())
                Return False
            End If


            ' check index range
            If lIndex < 0 Then
                ' negative numbers are allowed
                ' index is corrected automatically
                lIndex = _aSections.Count
            ElseIf lIndex = 0 Then
                ' zero value is NOT allowed
                [Error].Raise(INIERR.INVALID_SECTION_NAME, _Resources(22), INSERTINDEX_STR, lIndex.ToString() & ".ġ" & sSection)
                Return False
            ElseIf lIndex > _aSections.Count Then
                ' too large value is NOT allowed
                [Error].Raise(INIERR.INVALID_SECTION_NAME, _Resources(20), INSERTINDEX_STR, lIndex.ToString() & ".ġ" & sSection)
                Return False
            End If


            If SectionExists(sSection) Then
                Select Case mv_lType
                    Case INI.Typ.Standard, INI.Typ.Windows
                        add = False
                    Case INI.Typ.FixFoto
                        add = True
                End Select
            End If
            If add Then
                ' The Order of named Sections is important, so save the new Section at given position
                wpSection = New Section([Error], Me)
                wpSection.INIType = mv_lType
                wpSection.Name = sSection
                _aSections.Insert(lIndex, wpSection)
                OnModified(New INIEventArgs(wpSection, INIEventArgs.EventAction.Add))

                Return True
            Else
                ' We only have to move the Section to the new Index
                wpSec = Item(sSection, True)

                ' else Section does not exist
                If wpSec Is Nothing Then Return False

                ' Marker for the index switch
                lOldIndex = _aSections.IndexOf(wpSec)

                If lOldIndex = lIndex Then
                    ' no reordering required
                    Return True
                End If

                _aSections.Remove(wpSec)
                If lIndex > _aSections.Count Then
                    _aSections.Add(wpSec)  ' add at end of list
                Else
                    _aSections.Insert(lIndex, wpSec)
                End If

                OnModified(New INIEventArgs(wpSec, INIEventArgs.EventAction.Move))
                Return True
            End If
        End Function

#End Region

#Region "Move Section"
        Public Overridable Function SectionMove(ByVal lIndex As Integer, ByVal sSection As String) As Boolean
            Dim lOldIndex As Integer
            Dim wpSec As Section

            If mv_bReadOnly Then Return False

            If String.IsNullOrEmpty(sSection) Then Return False

            wpSec = Item(sSection, True)

            ' Section does not exist
            If wpSec Is Nothing Then Return False

            ' check index range
            If lIndex < 0 Then
                ' negative numbers move the Section to the end of the list
                lIndex = _aSections.Count
            ElseIf lIndex > _aSections.Count Then
                ' too large value is NOT allowed
                [Error].Raise(INIERR.INVALID_SECTION_NAME, _Resources(20), "", lIndex.ToString() & ".ġ" & sSection)
                Return False
            End If

            lOldIndex = _aSections.IndexOf(wpSec)

            If lOldIndex = lIndex Then
                ' no reordering required
                Return True
            End If

            _aSections.Remove(wpSec)
            If lIndex > _aSections.Count Then
                _aSections.Add(wpSec)  ' add at end of list
            Else
                _aSections.Insert(lIndex, wpSec)
            End If

            OnModified(New INIEventArgs(wpSec, INIEventArgs.EventAction.Move))
            Return True
        End Function

        Public Overridable Function SectionMove(ByVal lIndex As Integer, ByVal wpSec As Section) As Boolean
            Static MOVESECTION_STR As String = ""
            Dim lOldIndex As Integer

            If mv_bReadOnly Then Return False

            If wpSec Is Nothing Then Return False

            lOldIndex = _aSections.IndexOf(wpSec)

            If lOldIndex = -1 Then
                ' Section is not part of this file
                [Error].Raise(INIERR.SECTION_NOKEY, _Resources(10), MOVESECTION_STR, lIndex.ToString() & ".ġ" & wpSec.Name)
                Return False
            End If

            ' check index range
            If lIndex < 0 Then
                ' negative numbers move the Section to the end of the list
                lIndex = _aSections.Count
            ElseIf lIndex > _aSections.Count Then
                ' too large value is NOT allowed
                [Error].Raise(INIERR.INVALID_SECTION_NAME, _Resources(20), MOVESECTION_STR, lIndex.ToString() & ".ġ" & wpSec.Name)
                Return False
            End If

            If lOldIndex = lIndex Then
                ' no reordering required
                Return True
            End If

            _aSections.Remove(wpSec)
            If lIndex > _aSections.Count Then
                _aSections.Add(wpSec)  ' add at end of list
            Else
                _aSections.Insert(lIndex, wpSec)
            End If

            OnModified(New INIEventArgs(wpSec, INIEventArgs.EventAction.Move))
            Return True
        End Function
#End Region


#Region "Sort Sections"
        Public Overridable Sub SectionSort()
            Dim cmpSec As SectionComparer

            cmpSec = New SectionComparer()
            _aSections.Sort(cmpSec)
            Me.OnModified(New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.Sort, Nothing))
        End Sub
        Public Overridable Sub SectionSort(ByVal lStartIndex As Integer, Optional ByVal count As Integer = -1)
            Dim Comparer As SectionComparer
            Dim lCount As Integer

            ' Any Section in the List ?
            If _aSections.Count = 0 Then
                Exit Sub
            End If

            ' check array range for start index
            If (lStartIndex >= _aSections.Count) Then
                Exit Sub
            End If

            ' negative start index starts with 0
            If (lStartIndex < 0) Then
                lStartIndex = 0
            End If


            ' determine last index to sort
            If (count < 0) OrElse (count >= _aSections.Count()) Then
                ' Negative-Value is Default: Sort all Sections to the End of the List
                count = _aSections.Count() - 1
            End If

            lCount = count - lStartIndex + 1
            If lCount <= 0 Then
                Exit Sub
            End If

            Comparer = New SectionComparer()
            _aSections.Sort(lStartIndex, lCount, Comparer)
            OnModified(New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.Sort, Nothing))
        End Sub

#End Region

#Region "Delete Sections"
        ''' <summary>
        ''' Delete a <see cref="Section"/> in the INI file.
        ''' </summary>
        ''' <param name="sSection">Specifies the <see cref="Section"/> to be deleted.</param>
        ''' <returns>True if successful, otherwise False.</returns>
        ''' <remarks>
        ''' If the <see cref="Section"/> to delete is the active section, the <see cref="INI.File"/> does no longer contain an active <see cref="Section"/>.
        ''' <para>Remark: If You want to delete all entries in an INI file, a new and empty INI file is faster. Just delete the INI file and create a new and empty one. This can be done with the instruction NewEmptyFile.</para>
        ''' </remarks>
        ''' 
        Public Function SectionDelete(ByVal sSection As String) As Boolean
            Dim wpSec As Section

            Dim SectionSearch As New Section.SectionSearch(sSection)
            wpSec = _aSections.Find(AddressOf SectionSearch.ByName)
            SectionSearch = Nothing

            If wpSec IsNot Nothing Then
                If wpSec Is _ActiveSection Then
                    _ActiveSection = Nothing
                End If

                _aSections.Remove(wpSec)
                OnModified(New INIEventArgs(wpSec, INIEventArgs.EventAction.Remove))

                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Delete a section in the INI file.
        ''' </summary>
        ''' <param name="WPSec">Specifies the <see cref="Section"/> to be deleted (can be ANY <see cref="Section"/>, including the default <see cref="Section"/>)</param>
        ''' <returns>True if successful, otherwise False.</returns>
        ''' <remarks>
        ''' If the <see cref="Section"/> to delete is the active section, the <see cref="INI.File"/> does no longer contain an active <see cref="Section"/>.
        ''' <para>Remark: If You want to delete all entries in an INI file, a new and empty INI file is faster. Just delete the INI file and create a new and empty one. This can be done with the instruction NewEmptyFile.</para>
        ''' </remarks>
        Public Function SectionDelete(ByVal WPSec As Section) As Boolean
            If WPSec IsNot Nothing Then
                If WPSec Is _ActiveSection Then
                    _ActiveSection = Nothing
                End If

                _aSections.Remove(WPSec)
                Me.OnModified(New INIEventArgs(WPSec, INIEventArgs.EventAction.Remove))
                Return True
            End If

            Return False
        End Function
        ''' <summary>
        ''' Delete a section in the INI file at a specified location.
        ''' </summary>
        ''' <param name="lIndex">Specifies the position of the <see cref="Section"/> to be deleted (can be any <see cref="Section"/>, including the default <see cref="Section"/>).</param>
        ''' <returns>True if successful, otherwise False.</returns>
        ''' <remarks>
        ''' If the <see cref="Section"/> to delete is the active section, the <see cref="INI.File"/> does no longer contain an active <see cref="Section"/>.
        ''' <para>Remark: If You want to delete all entries in an INI file, a new and empty INI file is faster. Just delete the INI file and create a new and empty one. This can be done with the instruction NewEmptyFile.</para>
        ''' </remarks>
        Public Function SectionDelete(ByVal lIndex As Integer) As Boolean
            If lIndex < 0 Or lIndex >= _aSections.Count Then
                ' out of boundary
                Return False
            End If

            Dim WPSec As Section = _aSections(lIndex)

            If WPSec Is _ActiveSection Then
                _ActiveSection = Nothing
            End If
            _aSections.RemoveAt(lIndex)

            OnModified(New INIEventArgs(WPSec, INIEventArgs.EventAction.Remove))

            Return True
        End Function

#End Region

#Region "Test for section"

        ''' <summary>
        ''' Test if a <see cref="Section"/> exists.
        ''' </summary>
        ''' 
        ''' <param name="sSection">Specifies the <see cref="Section"/> (null/Nothing IS NOT allowed, an empty name stands for the default <see cref="Section"/>). Comparison is case sensitive!</param>
        ''' 
        ''' <returns>True if the <see cref="Section"/> exists inside the INI file, otherwise False.</returns>
        ''' 
        Public Function SectionExists(ByVal sSection As String) As Boolean
            If sSection Is Nothing Then
                ' no tested
                Return False
            End If

            ' default section
            If sSection.Length = 0 Then Return True

            ' User Section
            Dim SectionSearch As New Section.SectionSearch(sSection)

            Try
                Return _aSections.FindIndex(AddressOf SectionSearch.ByName) > -1

            Finally
                SectionSearch = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Test if a <see cref="Section"/> exists.
        ''' </summary>
        ''' 
        ''' <param name="WPSec">Specifies the <see cref="Section"/> (can be any <see cref="Section"/>, including the default <see cref="Section"/>, but not null/Nothing).</param>
        ''' 
        ''' <returns>True if the <see cref="Section"/> exists inside the INI file, otherwise False.</returns>
        ''' 
        Public Function SectionExists(ByVal WPSec As Section) As Boolean
            If WPSec Is Nothing Then
                Return False
            End If

            Return _aSections.Contains(WPSec)
        End Function
        ''' <summary>
        ''' Test if a <see cref="Section"/> exists at a specified location.
        ''' </summary>
        ''' 
        ''' <param name="lIndex">Specifies the position of the <see cref="Section"/> to check (can be any <see cref="Section"/>, including the default <see cref="Section"/>).</param>
        ''' 
        ''' <returns>True if the <see cref="Section"/> exists at the specified location inside the INI file, otherwise False.</returns>
        ''' 
        Public Function SectionExists(ByVal lIndex As Integer) As Boolean
            ' Range check
            If lIndex <= -1 OrElse lIndex >= _aSections.Count Then Return False

            Return True
        End Function
#End Region

#Region "Rename Sections"
        Public Function SectionRename(ByVal sSection As String, ByVal sNewSec As String) As Boolean
            Dim wpSec As Section

            wpSec = Item(sSection, True)
            If wpSec Is Nothing Then Return False

            wpSec.Name = sNewSec
            wpSec = Nothing

            Return True
        End Function

        Public Function SectionRename(ByVal lIndex As Integer, ByVal sNewSec As String) As Boolean
            Dim [compare] As Section

            [compare] = Item(lIndex)

            If [compare] Is Nothing Then Return False

            [compare].Name = sNewSec
            [compare] = Nothing

            Return True
        End Function
#End Region

#Region "Import Sections"
        Public Function SectionImport(ByVal importSec As Section, Optional ByVal sNewName As String = Nothing) As Boolean
            If mv_bReadOnly Then Return False
            If ((importSec Is Nothing)) Then
                Return False
            End If
            If ((sNewName Is Nothing)) Then
                sNewName = importSec.Name
            End If

            Dim add As Boolean = True
            Dim wpSection As Section

            If String.IsNullOrEmpty(sNewName) Then
                ' invalid Section Name
                [Error].Raise(INIERR.INVALID_SECTION_NAME, _Resources(21), "", "")
                Return False
            ElseIf SectionExists(sNewName) Then
                Select Case mv_lType
                    Case INI.Typ.Standard, INI.Typ.Windows
                        add = False
                    Case INI.Typ.FixFoto
                        add = True
                End Select
            End If

            If add Then
                ' create the new section and add to List
                wpSection = CType(importSec.Clone, Section)
                wpSection.Name = sNewName
                _aSections.Add(wpSection)
                wpSection.Parent = Me
                Me.OnModified(New INIEventArgs(wpSection, INIEventArgs.EventAction.Add))
                Return True
            End If

            ' no action required
            Return False
        End Function
#End Region

#Region "Sections to Array"
        Public Function Sections(Optional ByVal RetType As VariantType = VariantType.Array Or VariantType.String) As Array
            Dim asTmp() As String
            Dim i As Integer

            ' determine type
            Select Case RetType
                Case VariantType.Array Or VariantType.String
                    ' if only names are necessary use an one dimensional array
                    ReDim asTmp(Me._aSections.Count - 1)

                    For i = 0 To asTmp.GetUpperBound(0)
                        asTmp(i) = Me._aSections(i).Name
                    Next

                    Return asTmp

                Case Else
                    ' if the hole sections are needed use a list
                    Return Me._aSections.ToArray()
            End Select
        End Function
        ''' <summary>
        ''' Return a zero based one-dimensional array of all section names or sections.
        ''' </summary>
        ''' 
        ''' <param name="type">The given type determine what is returned. If <paramref name="type"/> is an array of <see cref="String"/>, the function returns an array of all <see cref="Section"/> names in the <see cref="File"/> object. Otherwise all <see cref="Section"/> in the INI file will be returned as an array.</param>
        ''' 
        ''' <returns>
        ''' One-dimensional array with all <see cref="Section"/> names
        ''' <para>(This array includes the name of the default <see cref="Section"/>, see also <seealso cref="Section.IsDefaultSection"/>)</para>
        ''' or
        ''' <para>One-dimensional array with all <see cref="Section"/>.</para>
        ''' </returns>
        ''' 
        ''' <remarks>For the current count of <see cref="Section"/>'s in the <see cref="File"/>, see also <seealso cref="File.Count"/> property.</remarks>
        Public Function Sections(ByVal type As System.Type) As Array
            Dim asTmp() As String
            Dim i As Integer

            ' determine type
            Select Case type
                Case GetType(String())
                    ' if only names are necessary use an one dimensional array
                    ReDim asTmp(Me._aSections.Count - 1)

                    For i = 0 To asTmp.GetUpperBound(0)
                        asTmp(i) = Me._aSections(i).Name
                    Next

                    Return asTmp

                Case Else
                    ' if the hole sections are needed use a list
                    Return Me._aSections.ToArray()
            End Select
        End Function

#End Region

#End Region

#Region "Get Values"
        ''' <summary>
        ''' Get all the values within the active <see cref="Section"/> as a string array from the current <see cref="File"/> object (obsolete - use <see cref="Section.Values"/> instead).
        ''' </summary>
        ''' 
        ''' <returns>
        ''' The string array containing all values from the <see cref="Section"/>
        ''' <para>Empty if no <see cref="Section"/> is active; in this case the <see cref="Error"/> object is set.</para>
        ''' </returns>
        ''' 
        ''' <remarks>
        ''' This method can be accessed after a <see cref="Section"/> (as well as the default section, see also <seealso cref="Section.IsDefaultSection"/>) is activated.
        ''' <para>Each <see cref="Section"/> can be activated with <see cref="File.Section"/> or by <seealso cref="File.SectionIndex"/> property.</para>
        ''' </remarks>
        Public Function Values() As String()
            If _ActiveSection Is Nothing Then
                [Error].Raise(INIERR.ACTIVE_SECTION_OBSOLETE, _Resources(2), "", "")
                Return New String() {}
            Else
                Return Me._ActiveSection.Values()
            End If
        End Function
#End Region

#Region "other"
        ''' <summary>
        ''' Get the version of the IxteRio component.
        ''' </summary>
        ''' 
        ''' <returns>The version string of the IxteRio component. Format: V.R.S</returns>
        ''' 
        ''' <remarks>Get file version number. A string containing the versions in the format V.R.S</remarks>
        ''' 
        Public Overridable Function Version() As String
            Return "3ĭȲ̴"
        End Function

        Public Shared Function TestSectionName(ByVal sSection As String) As Boolean
            If String.IsNullOrEmpty(sSection) Then Return False

            For i As Integer = 0 To SectionNameInvalidLiterals.Length - 1
                If sSection.Contains(SectionNameInvalidLiterals.Substring(i, 1)) Then Return False
            Next

            Return True
        End Function

        Public Shared Function InvalidSectionNameMessage(Optional sSecName As String = Nothing) As String
            Select Case True
                Case String.IsNullOrEmpty(sSecName) : sSecName = ""
                Case Else : sSecName = "#" & sSecName & "#"
            End Select

            Return String.Format(_Resources(25), sSecName, SectionNameInvalidLiterals).Replace("""ġ", "!")
        End Function
#End Region

    End Class
End Namespace
