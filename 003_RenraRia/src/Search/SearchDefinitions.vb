' Builds and evaluates search criteria for the program's "miscellaneous" search category, plus
' helpers that describe files and match folder names. SearchMisc is filled either by Load or by
' setting Variable, then Compare, then Value; Value picks a concrete SearchDefinition from the
' tag, and Test delegates matching to it, while Save writes the same five fields that Load reads
' back. FileItem holds a file's path, write time and metadata flags. FolderSearchExact and
' FolderSearchTile implement FolderSearchItem for whole-name and ordered-fragment folder matching.
Imports System.IO

Namespace Search

#Region "Misc"

Partial Public Structure SearchMisc
    Implements SearchListItem

    ''' <summary>
    ''' Which miscellaneous criterion this item stands for; it is set only through the Variable
    ''' setter and decides what kind of definition Value builds.
    ''' </summary>
    Private _MiscTag As SearchMiscEnum
    ''' <summary>
    ''' The concrete matcher built by Value, or Nothing when no value has been set or the value was
    ''' rejected.
    ''' </summary>
    Private mv_SearchDefinition As SearchDefinition
    ''' <summary>
    ''' Set when a value is rejected; no member here sets it back to False.
    ''' </summary>
    Private mv_bError As Boolean
    ''' <summary>
    ''' Read by Value for the title and name tags, so it must be assigned before Value is set.
    ''' </summary>
    Private mv_Compare As CompareMethod

    Public mv_Link As SearchBoolean
    Public mv_FindIt As SearchFind

    Public ReadOnly Property SearchDefinition As SearchDefinition Implements SearchListItem.SearchDefinition
        Get
            Return mv_SearchDefinition
        End Get
    End Property

    Public Function IsEmpty() As Boolean Implements SearchListItem.IsEmpty
        Return mv_SearchDefinition Is Nothing
    End Function

    ''' <summary>
    ''' Enum.Parse throws on a name that is not a SearchMiscEnum member.
    ''' </summary>
    Public Property Variable As String Implements SearchListItem.Variable
        Get
            Return _MiscTag.ToString
        End Get
        Set(ByVal value As String)
            _MiscTag = CType(System.Enum.Parse(GetType(SearchMiscEnum), value), SearchMiscEnum)

            ' Fills in the usual defaults (OR link, find = True) only when these are still
            ' Unknown, so values chosen earlier are kept.
            Select Case mv_Link
                Case SearchBoolean.Unknown
                    mv_Link = SearchBoolean.OR
            End Select
            Select Case mv_FindIt
                Case SearchFind.Unknown
                    mv_FindIt = SearchFind.True
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Turns the entered text into a definition according to _MiscTag; FindIt must be set first,
    ''' because Empty skips all parsing.
    ''' </summary>
    Public WriteOnly Property Value As String
        Set(ByVal value As String)
            ' Same defaults as the Variable setter, for callers that set Value without setting
            ' Variable first.
            Select Case mv_Link
                Case SearchBoolean.Unknown
                    mv_Link = SearchBoolean.OR
            End Select
            Select Case mv_FindIt
                Case SearchFind.Unknown
                    mv_FindIt = SearchFind.True
            End Select

            ' An "is empty" search ignores the text completely.
            If mv_FindIt = SearchFind.Empty Then
                mv_SearchDefinition = New SearchEmpty
                Exit Property
            End If

            ' Tags with no Case here leave mv_SearchDefinition unchanged.
            Select Case _MiscTag
                Case SearchMiscEnum.DPIExact
                    ' Every rejection path below shows a message, sets mv_bError and clears the
                    ' definition, so Failed becomes the caller's signal to drop the item.
                    Try
                        If String.IsNullOrEmpty(value) OrElse value.Trim.Length = 0 Then
                            Throw New ApplicationException(SearchMaster.ResourceString(SearchMaster.ResourceIndex.ValueMissing))
                        End If
                        ' Both branches build the same type; text with a dot is passed on without
                        ' the IsNumeric check.
                        If value.Contains(".") Then
                            mv_SearchDefinition = New NumericRational(value)
                        ElseIf IsNumeric(value) Then
                            mv_SearchDefinition = New NumericRational(value)
                        Else
                            Throw New ApplicationException(SearchMaster.ResourceString(SearchMaster.ResourceIndex.InvalidFormatDPI))
                        End If
                    Catch ex As Exception
                        RenraRia.MessageBox.Message.Show(String.Format(SearchMaster.ResourceString(SearchMaster.ResourceIndex.MsgErrorSearchDPI), Environment.NewLine, value, ex.Message), "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                        mv_bError = True
                        mv_SearchDefinition = Nothing
                    End Try
                Case SearchMiscEnum.DPIArea
                    Try
                        If String.IsNullOrEmpty(value) OrElse value.Trim.Length = 0 Then
                            Throw New ApplicationException(SearchMaster.ResourceString(SearchMaster.ResourceIndex.ValueMissing))
                        End If
                        ' The separators are removed only for this check, and the untouched text
                        ' goes to NumericRationalArea; for example "300-600" becomes "300600",
                        ' which is numeric, while "300-abc" is rejected.
                        If IsNumeric(value.Replace(",", "").Replace("/", "").Replace("-", "").Replace("!", "").Replace(":", "")) Then
                            mv_SearchDefinition = New NumericRationalArea(value)
                        Else
                            Throw New ApplicationException(SearchMaster.ResourceString(SearchMaster.ResourceIndex.InvalidFormatDPIRange))
                        End If
                    Catch ex As Exception
                        RenraRia.MessageBox.Message.Show(String.Format(SearchMaster.ResourceString(SearchMaster.ResourceIndex.MsgErrorSearchDPIRange), Environment.NewLine, value, ex.Message), "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                        mv_bError = True
                        mv_SearchDefinition = Nothing
                    End Try
                Case SearchMiscEnum.GPSDistance
                    Try
                        If String.IsNullOrEmpty(value) OrElse value.Trim.Length = 0 Then
                            Throw New ApplicationException(SearchMaster.ResourceString(SearchMaster.ResourceIndex.ValueMissing))
                        End If
                        ' A value without a colon is rejected before GeographicDistance sees it.
                        If Not value.Contains(":") Then
                            Throw New ApplicationException(SearchMaster.ResourceString(SearchMaster.ResourceIndex.TooLittleValues))
                        End If
                        mv_SearchDefinition = New GeographicDistance(value)
                    Catch ex As Exception
                        RenraRia.MessageBox.Message.Show(String.Format(SearchMaster.ResourceString(SearchMaster.ResourceIndex.MsgErrorSearchGPSDistance), Environment.NewLine, value, ex.Message), "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                        mv_bError = True
                        mv_SearchDefinition = Nothing
                    End Try
                Case SearchMiscEnum.ExifExist, _
                     SearchMiscEnum.IPTCExist, _
                     SearchMiscEnum.IPTCCharUTF8, _
                     SearchMiscEnum.IPTCCharSystem, _
                     SearchMiscEnum.IPTCCharOther, _
                     SearchMiscEnum.XMPExist, _
                    SearchMiscEnum.XMPSideCarFileExist, _
                     SearchMiscEnum.FormatPortrait, _
                     SearchMiscEnum.FormatLandscape, _
                     SearchMiscEnum.XMPMWGFaceField, SearchMiscEnum.XMPMWGPetField, SearchMiscEnum.XMPMWGBarcodeField, SearchMiscEnum.XMPMWGIndeterminateField

                    ' Presence and orientation tags need no operand, so the text is ignored and a
                    ' BooleanDefinition is created.
                    mv_SearchDefinition = New BooleanDefinition()

                Case SearchMiscEnum.XMPMWGFieldTitle, SearchMiscEnum.XMPMWGFieldName
                    Try
                        ' A plus sign selects fragment matching (TileString); otherwise the whole
                        ' string is compared, and both use mv_Compare.
                        If value.Contains("+") Then
                            mv_SearchDefinition = New TileString(value, mv_Compare)
                        Else
                            mv_SearchDefinition = New FullString(value, mv_Compare)
                        End If
                    Catch ex As Exception
                        RenraRia.MessageBox.Message.Show(String.Format(SearchMaster.ResourceString(SearchMaster.ResourceIndex.MsgErrorSearchElse), Environment.NewLine, value, ex.Message), "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                        mv_bError = True
                        mv_SearchDefinition = Nothing
                    End Try

            End Select

        End Set
    End Property

    ''' <summary>
    ''' Builds a distance search around the given point; the assigned value is the distance, and
    ''' zero is accepted.
    ''' </summary>
    Public WriteOnly Property Value(ByVal Latitude As RenraRia.Types.Latitude, ByVal Longitude As RenraRia.Types.Longitude) As Double
        Set(ByVal value As Double)
            ' A negative distance or a missing coordinate marks the item as failed instead of
            ' throwing.
            If value < 0 Then
                mv_bError = True
                mv_SearchDefinition = Nothing
                Exit Property
            End If

            If Latitude Is Nothing Then
                mv_bError = True
                mv_SearchDefinition = Nothing
                Exit Property
            End If

            If Longitude Is Nothing Then
                mv_bError = True
                mv_SearchDefinition = Nothing
                Exit Property
            End If

            mv_SearchDefinition = New GeographicDistance(Latitude.toDouble, Longitude.toDouble, value)

        End Set
    End Property


    Private _value As Double

    Public ReadOnly Property MiscTag As SearchMiscEnum
        Get
            Return _MiscTag
        End Get
    End Property

    Public Function IPTCVariable() As String Implements SearchListItem.IPTCVariable
        Return ""
    End Function

    ''' <summary>
    ''' Reports which metadata blocks must be read to evaluate this item: Exif always, IPTC only for
    ''' the character-set tags, XMP only for the MWG region tags.
    ''' </summary>
    Public Function ExifRead() As Boolean Implements SearchListItem.ExifRead
        Return True
    End Function

    Public Function ExifWrite() As Boolean Implements SearchListItem.ExifWrite
        Return False
    End Function

    Public Function IPTCRead() As Boolean Implements SearchListItem.IPTCRead
        Select Case _MiscTag
            Case SearchMiscEnum.IPTCCharUTF8, SearchMiscEnum.IPTCCharSystem, SearchMiscEnum.IPTCCharOther
                Return True
        End Select
        Return False
    End Function

    Public Function IPTCWrite() As Boolean Implements SearchListItem.IPTCWrite
        Return False
    End Function

    Public Function XMPRead() As Boolean Implements SearchListItem.XMPRead
        Select Case _MiscTag
            Case SearchMiscEnum.XMPMWGFaceField, SearchMiscEnum.XMPMWGPetField, SearchMiscEnum.XMPMWGBarcodeField, SearchMiscEnum.XMPMWGIndeterminateField
                Return True
            Case SearchMiscEnum.XMPMWGFieldTitle, SearchMiscEnum.XMPMWGFieldName
                Return True
        End Select
        Return False
    End Function

    Public Function XMPWrite() As Boolean Implements SearchListItem.XMPWrite
        Return False
    End Function

    ''' <summary>
    ''' Miscellaneous criteria never ask for anything to be written.
    ''' </summary>
    Public Function Write() As Boolean Implements SearchListItem.Write
        Return False
    End Function

    ''' <summary>
    ''' Liest einen Eintrag, wie ihn Save schreibt: Kennung}Finden}Verknüpfung}Vergleich}Wert
    ''' </summary>
    Public Function Load(ByVal Item As String) As Batch.BatchListItem Implements Batch.BatchListItem.Load
        ' Empty text or fewer than five fields returns Nothing; a field that is not an enum name
        ' makes Enum.Parse throw.
        If String.IsNullOrEmpty(Item) Then Return Nothing
        ' The limit of 5 keeps any further "}" inside the value field, so values containing that
        ' character still load.
        Dim Parts() As String = Item.Split(New Char() {"}"c}, 5)
        If Parts.Length < 5 Then Return Nothing
        ' The order matters: Variable sets the tag and defaults, then FindIt, Link and Compare
        ' replace those defaults, and Value comes last so that it sees the final FindIt and
        ' Compare.
        Variable = Parts(0)
        mv_FindIt = CType([Enum].Parse(GetType(SearchFind), Parts(1)), SearchFind)
        mv_Link = CType([Enum].Parse(GetType(SearchBoolean), Parts(2)), SearchBoolean)
        mv_Compare = CType([Enum].Parse(GetType(CompareMethod), Parts(3)), CompareMethod)
        Value = Parts(4)
        ' Because this is a structure, the interface result holds a boxed copy of the loaded
        ' state.
        Return Me
    End Function

    ''' <summary>
    ''' Writes the five "}"-separated fields in the order Load expects; it reads
    ''' mv_SearchDefinition.Value, so it needs a definition to exist.
    ''' </summary>
    Public Function Save() As String Implements SearchListItem.Save
        Dim sSave As String = ""
        sSave = ""
        sSave &= Me._MiscTag.ToString
        sSave &= "}" & Me.mv_FindIt.ToString
        sSave &= "}" & Me.mv_Link.ToString
        sSave &= "}" & Me.mv_Compare.ToString

        sSave &= "}" & Me.mv_SearchDefinition.Value

        Return sSave
    End Function

    Public ReadOnly Property Failed As Boolean Implements SearchListItem.Failed
        Get
            Return mv_bError
        End Get
    End Property

    ''' <summary>
    ''' Builds the display text from link, find mode, category, tag and definition.
    ''' </summary>
    Public Overrides Function ToString() As String
        Try
            Return mv_Link.ToString & "!" & mv_FindIt.ToString & "#įȡ" & SearchMaster.ResourceString(SearchMaster.ResourceIndex.Miscellaneous) & "/" & _MiscTag.ToString & "8ġ" & mv_SearchDefinition.toString
        Catch ex As NullReferenceException
            Return mv_Link.ToString & "!" & mv_FindIt.ToString & "#įȡ" & SearchMaster.ResourceString(SearchMaster.ResourceIndex.Miscellaneous) & "/" & _MiscTag.ToString & "8ġ" & SearchMaster.ResourceString(SearchMaster.ResourceIndex.Error) & """ģȠ"
        End Try
    End Function

    Public Property Compare As CompareMethod Implements SearchListItem.Compare
        Get
            Return mv_Compare
        End Get
        Set(ByVal value As CompareMethod)
            mv_Compare = value
        End Set
    End Property

    Public ReadOnly Property MetaType As Batch.MetaType Implements SearchListItem.MetaType
        Get
            Return Batch.MetaType.Misc
        End Get
    End Property

    Public Property FindIt As SearchFind Implements SearchListItem.FindIt
        Get
            Return mv_FindIt
        End Get
        Set(ByVal value As SearchFind)
            mv_FindIt = value
        End Set
    End Property

    Public Property Link As SearchBoolean Implements SearchListItem.Link
        Get
            Return mv_Link
        End Get
        Set(ByVal value As SearchBoolean)
            mv_Link = value
        End Set
    End Property

    ''' <summary>
    ''' True passes the definition's result through and False inverts it; both need a definition.
    ''' Empty matches Nothing or an empty string. Any other find mode, or any other value type under
    ''' Empty, gives False.
    ''' </summary>
    Public Function Test(value As Object) As Boolean Implements SearchListItem.Test
        Select Case mv_FindIt
            Case SearchFind.True
                Return mv_SearchDefinition.Test(value)
            Case SearchFind.False
                Return Not mv_SearchDefinition.Test(value)
            Case SearchFind.Empty
                If value Is Nothing Then
                    Return True
                ElseIf TypeOf value Is String Then
                    Return String.IsNullOrEmpty(DirectCast(value, String))
                End If
        End Select
        Return False
    End Function

    Public Property BackColor As Color Implements SearchListItem.BackColor
    Public Property ForeColor As Color Implements SearchListItem.ForeColor
    Public Property SelectedBackColor As Color Implements SearchListItem.SelectedBackColor
    Public Property SelectedForeColor As Color Implements SearchListItem.SelectedForeColor

    Private _Index As Integer
    Public Property Index As Integer Implements SearchListItem.Index
        Get
            Return _Index
        End Get
        Set(ByVal value As Integer)
            _Index = value
        End Set
    End Property

End Structure

#End Region

#Region "FolderChecks"

Public Structure FileItem

    Public FullName As String
    Public LastWriteTime As Date
    Private mv_MetaDateTimeOriginal As Date
    Public OriginalTimePresent As Boolean
    Public IPTCDateTime As Date
    Public ExifExists As Boolean
    Public IPTCExists As Boolean
    Public XMPExists As Boolean
    Public Failed As Boolean

    ''' <summary>
    ''' On any exception only Failed is set, and FullName stays Nothing because it is assigned after
    ''' the file is read.
    ''' </summary>
    Public Sub New(ByVal sFullName As String)
        Try
            LastWriteTime = (New FileInfo(sFullName)).LastWriteTime
            FullName = sFullName
        Catch 'ignore failures
            Failed = True
        End Try
    End Sub

    ''' <summary>
    ''' Takes the write time as given, without reading the file system.
    ''' </summary>
    Public Sub New(ByVal sFullName As String, ByVal dLastWriteTime As Date)
        FullName = sFullName
        LastWriteTime = dLastWriteTime
    End Sub

    ''' <summary>
    ''' Setting any date also marks the original time as present, which keeps Date's default value
    ''' apart from a date that was actually set.
    ''' </summary>
    Public WriteOnly Property OriginalTime As Date
        Set(value As Date)
            mv_MetaDateTimeOriginal = value
            OriginalTimePresent = True
        End Set
    End Property

End Structure

''' <summary>
''' Matches one folder name exactly, ignoring case.
''' </summary>
Public Structure FolderSearchExact
    Implements FolderSearchItem

    Public FolderName As String
    Private mv_Failed As Boolean

    Public Sub New(ByVal sFolderName As String)
        FolderName = sFolderName.Trim

        ' Only the hash of the lower-cased trimmed name is kept, and Test compares hashes.
        _HashCode = FolderName.ToLower.GetHashCode

        ' A name that is blank after trimming marks the search as failed.
        Select Case FolderName.Length
            Case Is = 0
                mv_Failed = True
        End Select

    End Sub

    ''' <summary>
    ''' The argument is lower-cased but not trimmed, so surrounding spaces stop a match.
    ''' </summary>
    Public Function Test(value As String) As Boolean Implements FolderSearchItem.Test
        Return value.ToLower.GetHashCode = _HashCode
    End Function

    Public ReadOnly Property Failed As Boolean Implements FolderSearchItem.Failed
        Get
            Return mv_Failed
        End Get
    End Property

    Private _HashCode As Integer
End Structure

Public Structure FolderSearchTile
    Implements FolderSearchItem

    Private mv_Search() As String
    Private mv_Failed As Boolean

    ''' <summary>
    ''' Ordnername mit * als Platzhalter: die Teile zwischen den * müssen in dieser Reihenfolge im Namen stehen.
    ''' </summary>
    Public Sub New(ByVal sFolderName As String)
        ' Empty pieces are dropped, so "ab**cd" and "*ab*cd*" both give {"ab","cd"}, and a pattern
        ' of only asterisks gives an empty array.
        mv_Search = sFolderName.Trim.Split("*"c).Where(Function(t) t.Length > 0).ToArray
        ' Only blank input fails; "*" is not a failure and matches every non-blank name.
        mv_Failed = sFolderName.Trim.Length = 0
    End Sub

    ''' <summary>
    ''' Looks for each fragment in order, case-insensitively, starting each search just after the
    ''' previous hit; nothing is tied to the start or end of the name.
    ''' </summary>
    Public Function Test(ByVal value As String) As Boolean Implements FolderSearchItem.Test
        ' InStr positions start at 1, and a result of 0 means the fragment was not found.
        Dim iMatch As Integer = 1
        value = value.Trim
        If value.Length = 0 Then
            Return False
        End If
        If mv_Search.Length = 0 Then
            Return True
        End If
        For y As Integer = 0 To mv_Search.GetUpperBound(0)
            ' Example for {"ab","cd"} on "xabycd": "ab" is found at 2 and the search moves to 4,
            ' then "cd" is found at 5, so the name matches; in "cdab", "ab" is found at 3 and
            ' nothing follows, so it fails.
            iMatch = InStr(iMatch, value, mv_Search(y), CompareMethod.Text)
            If iMatch <> 0 Then

                ' Moving past the whole fragment stops overlapping hits, so "aba*ba" does not
                ' match "aba".
                iMatch += mv_Search(y).Length
            Else
                Return False
            End If
        Next
        Return True
    End Function

    Public ReadOnly Property Failed As Boolean Implements FolderSearchItem.Failed
        Get
            Return mv_Failed
        End Get
    End Property

End Structure

#End Region

End Namespace
