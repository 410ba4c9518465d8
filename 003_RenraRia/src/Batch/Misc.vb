' Defines a batch list entry that holds one miscellaneous action and its parameter text, and turns
' that text into working objects. Set Action first, because it clears the stored value for most
' actions. Setting Value then checks or parses the text and may show dialogs. For imports it
' leaves a DataBaseInfo in the shared _Data field, and for protocol lists an ImageList. OpenAction
' and CloseAction bracket a run: they reopen or dispose the import table, or prepare the protocol
' target and later write the collected names through ImageList.Store. Save and Load keep action
' and value as a pipe-separated record, and Load replays the setters with the field-mapping dialog
' suppressed.
Namespace Batch
  ''' <summary>
  ''' The action is held in _Action, its serialized parameter in _Value and the parsed object in
  ''' _Data. _ActionIsOpen records that OpenAction, or an import assignment to Value, has run
  ''' without a matching CloseAction.
  ''' </summary>
  Public Class Misc
    Implements BatchListItem, RenraRia.Dialog.Routinen.ListBasics.ColorListItem
    ''' <summary>
    ''' Short cut for "actions with MiscAction.CSVImport or MiscAction.dBaseImport 
    ''' for importing database"
    ''' </summary>
    Public Class DataBaseInfo
      Public File As String
      ''' <summary>
      ''' The open table, or Nothing after CloseAction. A table already here is disposed before a
      ''' new one replaces it.
      ''' </summary>
      Public Table As RenraRia.DataBase.Table
      ''' <summary>
      ''' Each tuple pairs an alias in Item1 with the table's own field name in Item2. Opening looks
      ''' up the field by Item2 and renames it to Item1. Entries that are Nothing are skipped.
      ''' </summary>
      Public [Alias]() As Tuple(Of String, String)
      Public Tag As Object
      ''' <summary>
      ''' -1 means no code page was stored. OpenAction then opens CSV files with code page 65001 and
      ''' assigns no code page to a dBASE field set.
      ''' </summary>
      Public CodePage As Integer = -1
    End Class
    ''' <summary>
    ''' Short cut for "actions with MiscAction.PicSuccess2List or 
    ''' MiscAction.PicError2List OrElse  MiscAction.PicAllways2List"
    ''' for protocol files
    ''' </summary>
    Public Class ImageList
      Public StorePath As String
      ''' <summary>
      ''' Name of the INI section that receives the names. It is used only by the ImageList form.
      ''' </summary>
      Public StoreSection As String
      Public Files As New List(Of String)
      ''' <summary>
      ''' Starts as the INI form unless the Value setter assigns another type.
      ''' </summary>
      Public Type As ListType = ListType.ImageList

      ''' <summary>
      ''' Makes sure the target folder exists before a run and, for the INI form, also the INI file,
      ''' so that Store can open it. If the folder cannot be created, the helper's message is thrown
      ''' as an ApplicationException. An unknown type returns False. A text list returns True
      ''' without creating the file, because Store creates or overwrites it anyway.
      ''' </summary>
      Public Function Prepare() As Boolean
        Select Case Me.Type
          Case ListType.TextFile
            ' The folder is taken from the directory part of StorePath, so StorePath must be a
            ' full file path rather than a folder.
            If Not IO.Directory.Exists(IO.Path.GetDirectoryName(StorePath)) Then
              Dim CR As AppFunctions.CheckValues = AppFunctions.CreateDirectory(IO.Path.GetDirectoryName(StorePath))
              Select Case CR.Result
                Case AppFunctions.CheckResult.CheckOk
                Case Else
                  Throw New ApplicationException(CR.ErrorMessage)
              End Select
            End If
            Return True
          Case ListType.ImageList
            If Not IO.Directory.Exists(IO.Path.GetDirectoryName(StorePath)) Then
              Dim CR As AppFunctions.CheckValues = AppFunctions.CreateDirectory(IO.Path.GetDirectoryName(StorePath))
              Select Case CR.Result
                Case AppFunctions.CheckResult.CheckOk
                Case Else
                  Throw New ApplicationException(CR.ErrorMessage)
              End Select
            End If
          Case Else
            Return False
        End Select
        ' Only the ImageList case reaches this point: TextFile returns early and unknown types
        ' return False.
        If Not IO.File.Exists(StorePath) Then
          INI.FileBase.CreateINI(StorePath)
        End If
        Return True
      End Function

      ''' <summary>
      ''' Writes the collected names in append order and then empties Files, so the next run starts
      ''' with an empty list.
      ''' </summary>
      Public Sub Store()
        Select Case Me.Type
          Case ListType.TextFile
            ' FileMode.Create truncates an existing file, so every store replaces the earlier list
            ' instead of adding to it.
            Using outfile As IO.FileStream = System.IO.File.Open(StorePath, IO.FileMode.Create, IO.FileAccess.ReadWrite, IO.FileShare.ReadWrite)
              ' The writer uses UTF-8 without a byte order mark and a 1024-character buffer.
              ' leaveOpen True keeps outfile open when the writer is disposed, and outfile is
              ' flushed and closed separately afterwards.
              Using outstream As New IO.StreamWriter(outfile, New Text.UTF8Encoding(False), 1024, True)
                ' One name per line, in the order Append received them, duplicates included.
                For i As Integer = 0 To Files.Count - 1
                  outstream.WriteLine(Files(i))
                Next
                outstream.Flush()
                outstream.Close()
              End Using
              outfile.Flush()
              outfile.Close()
            End Using
          Case ListType.ImageList
            ' The INI form writes nothing when the file is missing, which is why Prepare creates
            ' it beforehand. The names are still cleared below.
            If IO.File.Exists(StorePath) Then
              Dim IniFile As INI.FileBase = New INI.FileBase(StorePath)
              IniFile.SectionAddIfNotExist(StoreSection, True)
              Dim Sect As INI.Section = IniFile.Item(StoreSection, True)
              ' Leaving here skips the Files.Clear at the end, so the collected names stay in
              ' memory.
              If Sect Is Nothing Then Exit Sub
              Sect.Key("Type") = 2
              Sect.INIType = INI.Typ.FixFoto
              ' All names go under the File key in a single call, taken from an array snapshot of
              ' the list.
              Sect.KeyAdd("File", Files.ToArray)
              IniFile.Save(False)
              IniFile = Nothing
            End If
          Case Else
        End Select
        ' Runs for both list types and for unknown types alike, so a stored list is never written
        ' twice.
        Files.Clear()
      End Sub

      ''' <summary>
      ''' Appends without checking for duplicates or existence; Store writes exactly this sequence.
      ''' </summary>
      Public Sub Append(ByVal File As String)
        Files.Add(File)
      End Sub

      ''' <summary>
      ''' ImageList is declared first, so it is the default value 0 that an unassigned ListType
      ''' variable holds in the Value setter.
      ''' </summary>
      Public Enum ListType
        ImageList
        TextFile
      End Enum

    End Class
    ''' <summary>
    ''' _Value is the serialized parameter that Save writes out. The Value setter replaces it with a
    ''' normalized form of what it was given.
    ''' </summary>
    Dim _Action As MiscAction = MiscAction.NoAction
    Dim _Value As String = ""
    ''' <summary>
    ''' Depending on the action, this is a DataBaseInfo, an ImageList or an XMP document. It is
    ''' replaced by the Value setter.
    ''' </summary>
    Protected _Data As Object

    ''' <summary>
    ''' Set by OpenAction and by the CSV and dBASE branches of the Value setter, and cleared by
    ''' CloseAction. While it is True, OpenAction does nothing.
    ''' </summary>
    Protected _ActionIsOpen As Boolean = False
    Public ReadOnly Property Data As Object
      Get
        Return _Data
      End Get
    End Property

    ''' <summary>
    ''' Changing the action clears _Value for every action except NoAction and TimeShift, so callers
    ''' must assign Action before Value; Load does so. _Data is left as it was.
    ''' </summary>
    Public Property Action As MiscAction
      Get
        Return _Action
      End Get
      Set(value As MiscAction)
        _Action = value
        Select Case value
          Case MiscAction.NoAction, MiscAction.TimeShift
          Case Else
            _Value = ""
        End Select
      End Set
    End Property

    ''' <summary>
    ''' Readies the resources for the current action: it reopens the import table described by the
    ''' stored DataBaseInfo, or prepares the protocol list. Nothing happens if the action is already
    ''' open, if _Data is of the wrong type, or if the action has no case here.
    ''' </summary>
    Public Sub OpenAction()
      If _ActionIsOpen Then Exit Sub
      Select Case _Action
        Case MiscAction.CSVImport
          Dim dbi As DataBaseInfo = TryCast(_Data, Misc.DataBaseInfo)
          If dbi Is Nothing Then Exit Sub
          Dim CSV As RenraRia.DataBase.CSV.CSVTable = TryCast(dbi.Table, RenraRia.DataBase.CSV.CSVTable)
          ' A table left over from an earlier Value assignment is disposed first, so only this
          ' method's new instance keeps the file open.
          If CSV IsNot Nothing Then
            If TypeOf CSV Is IDisposable Then
              If Not CSV.IsDisposed Then
                CSV.Dispose()
              End If
              CSV = Nothing
              dbi.Table = Nothing
            End If
          End If
          ' Code page -1 means none was stored, and the CSV table then opens with code page 65001.
          If dbi.CodePage > -1 Then
            CSV = New RenraRia.DataBase.CSV.CSVTable(dbi.File, dbi.CodePage)
          Else
            CSV = New RenraRia.DataBase.CSV.CSVTable(dbi.File, 65001)
          End If
          ' Reapplies the saved aliases to the newly opened fields. Each field is found by its
          ' original name in Item2 and renamed to Item1, and aliases whose field no longer exists
          ' are skipped.
          If dbi.Alias IsNot Nothing Then
            ' j ranks the key field picked so far: 3 after a file alias, 2 after the middle case,
            ' 1 after last access. A later alias initiates key access only if it outranks the
            ' current pick, and a file alias ends the choice. Example: aliases in the order last
            ' access, file raise j to 1 and then 3, so key access is initiated twice and the file
            ' field is the one kept last.
            Dim j As Integer = 0
            For i As Integer = 0 To dbi.Alias.Length - 1
              If dbi.Alias(i) IsNot Nothing Then
                Dim f As RenraRia.DataBase.CSV.CSVTable.CSVField = CSV.FieldSet(dbi.Alias(i).Item2)
                If f IsNot Nothing Then
                  f.Name = dbi.Alias(i).Item1
                  Select Case j 'when not eoa set KeyAccess to first file and last access date field
                    Case < 3
                      Select Case dbi.Alias(i).Item1.ToLower
                        Case "file"
                          CSV.InitiateKeyAccess4String(CSV.FieldSet(dbi.Alias(i).Item1).Index, True, True)
                          j = 3
                        Case ""
                          If j < 2 Then
                            CSV.InitiateKeyAccess4String(CSV.FieldSet(dbi.Alias(i).Item1).Index, True, True)
                            j = 2
                          End If
                        Case "last access"
                          If j < 1 Then
                            CSV.InitiateKeyAccess4String(CSV.FieldSet(dbi.Alias(i).Item1).Index, True, True)
                            j = 1
                          End If
                      End Select
                  End Select
                End If
              End If
            Next
          End If
          ' The new table goes back into the same DataBaseInfo, so CloseAction finds and disposes
          ' exactly this instance.
          dbi.Table = CSV
          _ActionIsOpen = True
        ' Follows the CSV sequence, except that the code page is assigned to the field set after
        ' opening, and only when one was stored.
        Case MiscAction.dBASEImport
          Dim dbi As DataBaseInfo = TryCast(_Data, Misc.DataBaseInfo)
          If dbi Is Nothing Then Exit Sub
          Dim dBASE As RenraRia.DataBase.dBASE.dBASETable = TryCast(dbi.Table, RenraRia.DataBase.dBASE.dBASETable)
          If dBASE IsNot Nothing Then
            If TypeOf dBASE Is IDisposable Then
              If Not dBASE.IsDisposed Then
                dBASE.Dispose()
              End If
              dBASE = Nothing
              dbi.Table = Nothing
            End If
          End If
          dBASE = New RenraRia.DataBase.dBASE.dBASETable(dbi.File, False, False, True)
          If dbi.CodePage > -1 Then
            dBASE.FieldSet.CodePage = dbi.CodePage
          End If
          If dbi.Alias IsNot Nothing Then
            ' c ranks key fields in the same way as j in the CSV case.
            Dim c As Integer = 0
            For i As Integer = 0 To dbi.Alias.Length - 1
              If dbi.Alias(i) IsNot Nothing Then
                Dim f As RenraRia.DataBase.dBASE.dBASETable.dBASEField = dBASE.FieldSet(dbi.Alias(i).Item2)
                If f IsNot Nothing Then
                  f.Name = dbi.Alias(i).Item1
                  Select Case c 'when not eoa set KeyAccess to first file and last access date field
                    Case < 3
                      Select Case dbi.Alias(i).Item1.ToLower
                        Case "file"
                          dBASE.InitiateKeyAccess4String(dBASE.FieldSet(dbi.Alias(i).Item1).Index, True, True)
                          c = 3
                        Case ""
                          If c < 2 Then
                            dBASE.InitiateKeyAccess4String(dBASE.FieldSet(dbi.Alias(i).Item1).Index, True, True)
                            c = 2
                          End If
                        Case "last access"
                          If c < 1 Then
                            dBASE.InitiateKeyAccess4String(dBASE.FieldSet(dbi.Alias(i).Item1).Index, True, True)
                            c = 1
                          End If
                      End Select
                  End Select
                End If
              End If
            Next
          End If
          dbi.Table = dBASE
          _ActionIsOpen = True
        ' All three protocol actions open in the same way. The list is prepared so that its
        ' folder, and for INI lists the file, exist before any names arrive. The result of Prepare
        ' is not checked.
        Case MiscAction.PicSuccess2List, MiscAction.PicError2List, MiscAction.PicAllways2List
          Select Case _Action
            Case MiscAction.PicSuccess2List, MiscAction.PicError2List, MiscAction.PicAllways2List
              Dim List As ImageList = TryCast(_Data, Misc.ImageList)
              If List Is Nothing Then Exit Sub
              List.Prepare()
              _ActionIsOpen = True
          End Select
      End Select

    End Sub

    ''' <summary>
    ''' Releases what OpenAction set up: import tables are disposed and detached from their
    ''' DataBaseInfo, and protocol lists are written through Store. Returns at once if nothing is
    ''' open.
    ''' </summary>
    Public Sub CloseAction()
      If Not _ActionIsOpen Then Exit Sub
      Select Case _Action
        Case MiscAction.CSVImport
          ' The Finally clears the open flag even when _Data is not a DataBaseInfo or disposal
          ' throws, so a later OpenAction can run again.
          Try
            Dim dbi As DataBaseInfo = TryCast(_Data, Misc.DataBaseInfo)
            If dbi Is Nothing Then Exit Sub
            Dim CSV As RenraRia.DataBase.CSV.CSVTable = TryCast(dbi.Table, RenraRia.DataBase.CSV.CSVTable)
            If CSV IsNot Nothing Then
              If TypeOf CSV Is IDisposable Then
                If Not CSV.IsDisposed Then
                  CSV.Dispose()
                End If
              End If
              CSV = Nothing
              dbi.Table = Nothing
            End If
          Finally
            _ActionIsOpen = False
          End Try
        Case MiscAction.dBASEImport
          Try
            Dim dbi As DataBaseInfo = TryCast(_Data, Misc.DataBaseInfo)
            If dbi Is Nothing Then Exit Sub
            Dim dBASE As RenraRia.DataBase.dBASE.dBASETable = TryCast(dbi.Table, RenraRia.DataBase.dBASE.dBASETable)
            If dBASE IsNot Nothing Then
              If TypeOf dBASE Is IDisposable Then
                If Not dBASE.IsDisposed Then
                  dBASE.Dispose()
                End If
              End If
              dBASE = Nothing
              dbi.Table = Nothing
            End If
          Finally
            _ActionIsOpen = False
          End Try
        Case MiscAction.PicSuccess2List
          ' The flag is cleared before Store runs, so the action counts as closed even if writing
          ' the list throws.
          _ActionIsOpen = False
          Dim List As ImageList = TryCast(_Data, Misc.ImageList)
          If List Is Nothing Then Exit Sub
          List.Store()
        Case MiscAction.PicError2List
          _ActionIsOpen = False
          Dim List As ImageList = TryCast(_Data, Misc.ImageList)
          If List Is Nothing Then Exit Sub
          List.Store()
        Case MiscAction.PicAllways2List
          _ActionIsOpen = False
          Dim List As ImageList = TryCast(_Data, Misc.ImageList)
          If List Is Nothing Then Exit Sub
          List.Store()
      End Select


    End Sub

    ''' <summary>
    ''' Returns False as soon as Value contains any of the given characters, and True otherwise,
    ''' including for an empty character array.
    ''' </summary>
    Private Function CheckInvalidFolderChars(ByVal Value As String, ByVal InvalidChars() As Char) As Boolean
      For j As Integer = 0 To InvalidChars.GetUpperBound(0)
        If Value.Contains(InvalidChars(j)) Then Return False
      Next
      Return True
    End Function

    ''' <summary>
    ''' Checks and normalizes the parameter for the current action and stores the result in _Value,
    ''' plus, for file-based actions, the parsed object in _Data. Rejected input shows a message and
    ''' throws ApplicationException before _Value is assigned; GPS input is the exception and is
    ''' emptied instead. Actions without a case here leave _Value untouched. Several branches open
    ''' dialogs, so an assignment can wait on the user.
    ''' </summary>
    Public Property Value As String
      Get
        Return _Value
      End Get
      Set(value As String)
        Select Case _Action
          Case MiscAction.GPSDataDBInsert
            ' Accepts hours, minutes and seconds separated by semicolons, all numeric once the
            ' semicolons are removed. Two semicolons are appended, commas dropped and empty parts
            ' removed, then each part is clamped: hours to 0..24, minutes to 0..59, seconds to
            ' 0..59.99 with two decimals. Example: "30;75;7" becomes "24;59;7.00", with the
            ' decimal sign taken from the current culture.
            If IsNumeric(value.Replace(";", "")) Then
              Dim Parts() As String = (value & ";;").Replace(",", "").Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries)
              _Value = LimitRange(CInt(Parts(0)), 0, 24).ToString("d") & ";" & LimitRange(CInt(Parts(1)), 0, 59).ToString("d") & ";" & LimitRange(CSng(Parts(2)), 0, 59.99F).ToString("f2")
            Else
              ' Non-numeric input is reported, and the stored value becomes empty instead of
              ' keeping its earlier content.
              RenraRia.MessageBox.Message.Show(ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.Error) & "9Ģȣ" & _Value & "!ďȋ" & ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.ErrorTolerance),
                      ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.GPSTolerance),
                      RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
              _Value = ""
            End If
          ' Stored as given, without any check.
          Case MiscAction.DPI
            _Value = value
          Case MiscAction.XMPImportTile
            ' The trimmed text is a file path. The file must exist and parse as an XMP document,
            ' which is then kept in _Data. A missing file or a parse error shows a message and
            ' throws, so _Value keeps its earlier content.
            value = value.Trim(vbCr, vbLf, " "c)
            If IO.File.Exists(value) Then
              Try
                _Data = New RenraRia.Picture.XMP.Document(IO.File.ReadAllText(value))
              Catch ex As Exception
                RenraRia.MessageBox.Message.Show(String.Format(ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.BatchImportXMPFragmentError), value) & vbNewLine & ex.Message,
                        ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.BatchImportXMPFragmentTitle),
                        RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                Throw New ApplicationException
              End Try
            Else
              RenraRia.MessageBox.Message.Show(String.Format(ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.FileNotExists), value),
                      ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.BatchImportXMPFragmentTitle),
                      RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
              Throw New ApplicationException
            End If
            _Value = value
          Case MiscAction.XMPPet2PicFile, MiscAction.XMPFace2PicFile
            ' Three control characters become commas, and leading and trailing CR, LF and spaces
            ' are trimmed. Input that is only whitespace is emptied.
            value = value.Trim(vbCr, vbLf, " "c).Replace(Chr(&H16), ",").Replace(Chr(&HC), ",").Replace(Chr(&HB), ",")
            If String.IsNullOrWhiteSpace(value) Then value = ""
            ' Text containing '$' skips every path check below and is stored as it is after the
            ' normalization above.
            If Not value.Contains("$") Then
              ' Any character from Path.GetInvalidPathChars rejects the value with a message and
              ' an exception.
              If Not CheckInvalidFolderChars(value, IO.Path.GetInvalidPathChars) Then
                RenraRia.MessageBox.Message.Show(ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.MsgFolderContainsInvalidChars),
                                      ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.TitleInvalidChars),
                                      RenraRia.MessageBox.eIcon.Exclamation, _
                                      RenraRia.MessageBox.eButton.Ok Or RenraRia.MessageBox.eButton.None, _
                                      RenraRia.MessageBox.eButton.Ok, _
                                      String.Format(ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.HelpGuiltyFolderName), ""))
                Throw New ApplicationException
              End If
              ' The folder question appears only for a single target without ';' that does not yet
              ' exist. Yes creates the folder, and a failed creation shows the helper's message
              ' and throws. No and Cancel throw. Any other result falls through and the value is
              ' stored.
              If Not value.Contains(";") AndAlso Not IO.Directory.Exists(value) Then
                Select Case RenraRia.MessageBox.Message.Show(String.Format(ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.AskForFolderCreate), ""), "",
                  RenraRia.MessageBox.eIcon.Question, RenraRia.MessageBox.eButton.Cancel Or RenraRia.MessageBox.eButton.No Or RenraRia.MessageBox.eButton.Yes,
                  RenraRia.MessageBox.eButton.Yes, "")
                  Case RenraRia.MessageBox.eButton.Yes
                    Dim f As AppFunctions.CheckValues = AppFunctions.CreateDirectory(value)
                    Select Case f.Result
                      Case AppFunctions.CheckResult.CheckOk
                      Case Else
                        RenraRia.MessageBox.Message.Show(f.ErrorMessage, f.Value, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                        Throw New ApplicationException
                    End Select
                  Case RenraRia.MessageBox.eButton.No
                    Throw New ApplicationException
                  Case RenraRia.MessageBox.eButton.Cancel
                    Throw New ApplicationException
                End Select
              End If
            End If
            _Value = value
          ' Uses the same normalization and folder checks as the XMP face and pet targets.
          Case MiscAction.ExifAFArea2PicFile
            value = value.Trim(vbCr, vbLf, " "c).Replace(Chr(&H16), ",").Replace(Chr(&HC), ",").Replace(Chr(&HB), ",")
            If String.IsNullOrWhiteSpace(value) Then value = ""
            If Not value.Contains("$") Then
              If Not CheckInvalidFolderChars(value, IO.Path.GetInvalidPathChars) Then
                RenraRia.MessageBox.Message.Show(ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.MsgFolderContainsInvalidChars),
                                      ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.TitleInvalidChars),
                                      RenraRia.MessageBox.eIcon.Exclamation, _
                                      RenraRia.MessageBox.eButton.Ok Or RenraRia.MessageBox.eButton.None, _
                                      RenraRia.MessageBox.eButton.Ok, _
                                      String.Format(ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.HelpGuiltyFolderName), ""))
                Throw New ApplicationException
              End If
              If Not value.Contains(";") AndAlso Not IO.Directory.Exists(value) Then
                Select Case RenraRia.MessageBox.Message.Show(String.Format(ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.AskForFolderCreate), ""), "",
                  RenraRia.MessageBox.eIcon.Question, RenraRia.MessageBox.eButton.Cancel Or RenraRia.MessageBox.eButton.No Or RenraRia.MessageBox.eButton.Yes,
                  RenraRia.MessageBox.eButton.Yes, "")
                  Case RenraRia.MessageBox.eButton.Yes
                    Dim f As AppFunctions.CheckValues = AppFunctions.CreateDirectory(value)
                    Select Case f.Result
                      Case AppFunctions.CheckResult.CheckOk
                      Case Else
                        RenraRia.MessageBox.Message.Show(f.ErrorMessage, f.Value, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                        Throw New ApplicationException
                    End Select
                  Case RenraRia.MessageBox.eButton.No
                    Throw New ApplicationException
                  Case RenraRia.MessageBox.eButton.Cancel
                    Throw New ApplicationException
                End Select
              End If
            End If
            _Value = value
          ' Builds a CSV import from one of three inputs: an empty value, which opens a file
          ' dialog; a serialized value starting with '#'; or a plain path. The result is an open
          ' CSVTable with its aliases applied, wrapped in a new DataBaseInfo in _Data, together
          ' with a rebuilt serialized value.
          Case MiscAction.CSVImport
            ' A table still open from an earlier assignment is disposed and _Data cleared before
            ' anything new is parsed. If parsing then throws, _Data stays Nothing.
            If _ActionIsOpen Then
              Dim dbi As DataBaseInfo = TryCast(_Data, Misc.DataBaseInfo)
              Dim CSV As RenraRia.DataBase.CSV.CSVTable = TryCast(_Data, RenraRia.DataBase.CSV.CSVTable)
              If dbi IsNot Nothing Then
                If dbi.Table IsNot Nothing Then
                  If TypeOf dbi.Table Is IDisposable Then
                    If Not dbi.Table.IsDisposed Then
                      CType(dbi.Table, IDisposable).Dispose()
                    End If
                  End If
                  dbi.Alias = Nothing
                  dbi = Nothing
                End If
              End If
              _Data = Nothing
              _ActionIsOpen = False
            End If
            ' Defaults used unless parsing changes them: ';' as separator, code page 65001, no
            ' aliases.
            Dim F_Separator As Char = ";"c
            Dim FieldAlias() As Tuple(Of String, String) = Nothing
            Dim FilePath As String = Nothing
            Dim CodePage As Integer = 65001
            ' Empty input asks for a file. The extension chooses ',' for .csv and a tab for .tsv,
            ' and other files keep ';'. Cancel or Abort shows a message and throws.
            If String.IsNullOrWhiteSpace(value) Then
              Using Dat As New OpenFileDialog
                With Dat
                  .Title = ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.ImportSeparatedFileTitle)
                  .AddExtension = True
                  .FileName = ""
                  .Filter = ""
                  .FilterIndex = 1
                  .CheckFileExists = True
                  ' The dialog is owned by the first open form, so at least one form must be open
                  ' when Value is assigned.
                  Select Case .ShowDialog(Application.OpenForms(0))
                    Case DialogResult.OK
                      Select Case IO.Path.GetExtension(.FileName).ToLower
                        Case ".csv"
                          FilePath = .FileName
                          F_Separator = ","c
                          value = "#" & .FileName & ""
                        Case ".tsv"
                          FilePath = .FileName
                          F_Separator = vbTab
                          value = "#" & .FileName & ""
                        Case Else
                          FilePath = .FileName
                          value = "#" & .FileName & "#"
                      End Select
                    Case DialogResult.Cancel, DialogResult.Abort
                      RenraRia.MessageBox.Message.Show(ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.ValueIsEmpty), "", RenraRia.MessageBox.eIcon.None, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                      Throw New ApplicationException
                  End Select
                End With
              End Using
            End If
            ' A serialized value starts with '#'. The path is the text after it up to the first
            ' double quote, with U+0205 characters turned into '#'.
            If value.StartsWith("#") Then 'check value
              Dim fv As String = value.Substring(1, value.Length - 1).Replace(ChrW(&H205), ChrW(&H1))
              FilePath = fv.Split(""""c)(0).Replace(ChrW(&H1), "#"c)
              ' A missing file is reported, and a dialog preset with the old path lets the user
              ' pick another. The separator follows the new extension as above. If the chosen file
              ' still does not exist, ApplicationException is thrown.
              If Not IO.File.Exists(FilePath) Then
                RenraRia.MessageBox.Message.Show(String.Format(ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.FileNotExists), FilePath), "", RenraRia.MessageBox.eIcon.None, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                Using Dat As New OpenFileDialog
                  With Dat
                    .Title = ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.ImportSeparatedFileTitle)
                    .AddExtension = True
                    .FileName = FilePath
                    .Filter = ""
                    .FilterIndex = 1
                    .CheckFileExists = True
                    Select Case .ShowDialog(Application.OpenForms(0))
                      Case DialogResult.OK
                        Select Case IO.Path.GetExtension(.FileName).ToLower
                          Case ".csv"
                            FilePath = .FileName
                            F_Separator = ","c
                            value = "#" & .FileName & "#"
                          Case ".tsv"
                            FilePath = .FileName
                            F_Separator = vbTab
                            value = "#" & .FileName & "#"
                          Case Else
                            FilePath = .FileName
                            value = "#" & .FileName & "#"
                        End Select
                      Case DialogResult.Cancel, DialogResult.Abort
                        RenraRia.MessageBox.Message.Show(ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.ValueIsEmpty), "", RenraRia.MessageBox.eIcon.None, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                        Throw New ApplicationException
                    End Select
                  End With
                End Using
                If Not IO.File.Exists(FilePath) Then Throw New ApplicationException
              End If
              ' When the value contains 'alias', a code page token is read starting nine
              ' characters past that match. Non-word characters are skipped first, then letters,
              ' digits, '-' and '_' are collected until the next other character.
              Dim aliases As Integer = value.ToLower.IndexOf("alias")
              If aliases > -1 Then
                Dim Leer As Boolean = False
                Dim CPs As New Text.StringBuilder
                For i As Integer = aliases + 9 To value.Length - 1
                  Dim c As Char = value.Chars(i)
                  Select Case c
                    Case "0"c To "9"c, "a"c To "z"c, "A"c To "Z"c, "-"c, "_"c
                      Leer = True
                      CPs.Append(c)
                    Case Else
                      If Leer Then Exit For
                  End Select
                Next
                Leer = False
                Dim CPNumber As Integer
                ' A numeric token must equal an installed code page number. Any other token is
                ' compared with the lowercase names of the installed encodings.
                If Integer.TryParse(CPs.ToString, CPNumber) Then
                  For Each CP As System.Text.EncodingInfo In System.Text.Encoding.GetEncodings
                    If CP.CodePage = CPNumber Then
                      Leer = True
                      CodePage = CPNumber
                      Exit For
                    End If
                  Next
                Else
                  Dim s As String = CPs.ToString.ToString
                  For Each CP As System.Text.EncodingInfo In System.Text.Encoding.GetEncodings
                    If CP.Name.ToLower = s Then
                      Leer = True
                      CodePage = CP.CodePage
                      Exit For
                    End If
                  Next
                End If
                ' If nothing matched, the user must choose an encoding. The list shows
                ' "DisplayName(number)" entries with code page 65001 preselected and reappears
                ' until an entry is chosen.
                If Not Leer Then
                  Dim li As New List(Of String)
                  Dim DefItem As String = ""
                  For Each CP As System.Text.EncodingInfo In System.Text.Encoding.GetEncodings
                    li.Add(CP.DisplayName & "(" & CP.CodePage.ToString & ")")
                    If CP.CodePage = 65001 Then DefItem = CP.DisplayName & "(" & CP.CodePage.ToString & ")"
                  Next
                  Dim r As String
                  Do
                    r = RenraRia.Dialog.Listen.ListenAuswahl(My.Application.OpenForms(0), li.ToArray, "", False,
                                                                  DefItem, Nothing)
                    If Not String.IsNullOrEmpty(r) Then
                      For Each CP As System.Text.EncodingInfo In System.Text.Encoding.GetEncodings
                        ' The display name before the last '(' of the chosen entry identifies the
                        ' encoding.
                        If CP.DisplayName = r.Substring(0, r.LastIndexOf("("c)) Then
                          CodePage = CP.CodePage
                          Exit For
                        End If
                      Next
                    End If
                  Loop While String.IsNullOrEmpty(r)
                  li.Clear()
                End If
              End If
              ' Searches the value for the separator marker and uses the character right after its
              ' four characters. 'z' introduces a separator name in braces that must be a known
              ' one; '#' takes the following character itself; anything else shows a message and
              ' throws. Without a marker, the user chooses one from a list, the choice is appended
              ' to the value and the search runs again.
              Do
                Dim SepPos As Integer = value.ToLower.IndexOf("wŦɲ̼")
                If SepPos > -1 Then
                  SepPos += 4
                  Select Case value.Chars(SepPos)
                    Case "z"c
                      Dim SepEnd As Integer = value.IndexOf("}"c, SepPos + 1)
                      Dim SepName As String = value.Substring(SepPos + 1, SepEnd - SepPos - 1)
                      Select Case SepName.ToLower
                        Case "wţɣ"
                          F_Separator = vbTab
                        Case Else
                          RenraRia.MessageBox.Message.Show("", "", RenraRia.MessageBox.eIcon.None, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                          Throw New ApplicationException
                      End Select
                    Case "#"c
                      F_Separator = value.Chars(SepPos + 1)
                    Case Else
                      RenraRia.MessageBox.Message.Show("", "", RenraRia.MessageBox.eIcon.None, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                      Throw New ApplicationException
                  End Select
                  Exit Do
                End If
                Dim SepChoice As String
                Do
                  SepChoice = RenraRia.Dialog.Listen.ListenAuswahl(Application.OpenForms(0), New String() {"!Įȣ", "!Ĺȣ", "~Űɢ͠Ѽ"}, "", False,
                                                                   CStr(F_Separator), Nothing)
                Loop While String.IsNullOrEmpty(SepChoice)
                value = value & "" & SepChoice
              Loop
              ' The alias list is the text between the first two double quotes after 'alias='. It
              ' is split into tuples by CombineValues.MakeString2TupleArray with '-' and ':'
              ' inside a pair and '<' between pairs, the same delimiters passed when the list is
              ' written.
              Dim alia As Integer = value.ToLower.IndexOf("alias=")
              If alia > -1 Then
                Dim ali As String = value.Substring(alia).Split(""""c)(1)
                FieldAlias = RenraRia.Dialog.CombineValues.MakeString2TupleArray(ali, New String() {"-", ":"}, New String() {"<"}, True)
              End If
            Else
              ' A value without '#' is a bare path and must name an existing file, otherwise a
              ' message is shown and ApplicationException is thrown.
              FilePath = value
              If Not IO.File.Exists(FilePath) Then
                RenraRia.MessageBox.Message.Show(String.Format(ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.FileNotExists), FilePath), "", RenraRia.MessageBox.eIcon.None, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                Throw New ApplicationException
              End If
            End If
            ' The table is opened and the action flagged open right away, so a later OpenAction
            ' skips it until CloseAction has run.
            Dim tmp As Object = New RenraRia.DataBase.CSV.CSVTable(FilePath, CodePage)
            _ActionIsOpen = True
            CType(tmp, RenraRia.DataBase.CSV.CSVTable).Separator = F_Separator
            ' Candidate alias names for the mapping dialog: fixed entries including 'file', then
            ' every Exif variable name, another fixed entry, then every IPTC variable name.
            Dim alarray As New List(Of String)
            alarray.Add("")
            alarray.Add("")
            alarray.Add("file")
            alarray.Add("")
            alarray.Add("")
            If View._aExifVariables Is Nothing Then Call New View(Me).Dispose()  'preload View._ExifVariables
            For Each av As ListTranslateItem In View._aExifVariables
              alarray.Add(av.Name)
            Next
            alarray.Add("")
            For Each av As ListTranslateItem In View._aIPTCVariables
              alarray.Add(av.Name)
            Next
            ' Without saved aliases each field gets a default. 'file' and 'last access', compared
            ' without case, both map to the alias 'file'. Names that parse as an
            ' IPTCApplicationTag or ExifTag keep their own name, and the rest fall to the
            ' remaining branches.
            If FieldAlias Is Nothing Then
              ReDim FieldAlias(CType(tmp, RenraRia.DataBase.CSV.CSVTable).FieldSet.Count - 1)
              For i As Integer = 0 To CType(tmp, RenraRia.DataBase.CSV.CSVTable).FieldSet.Count - 1
                Dim fn As String = CType(tmp, RenraRia.DataBase.CSV.CSVTable).FieldSet(i).Name
                If String.Compare(fn, "file", True) = 0 OrElse String.Compare(fn, "last access", True) = 0 Then
                  FieldAlias(i) = New Tuple(Of String, String)("file", fn)
                ElseIf String.Compare(fn, "", True) = 0 OrElse String.Compare(fn, "", True) = 0 Then
                  FieldAlias(i) = New Tuple(Of String, String)("", fn)
                Else
                  Dim iptc As IPTCApplicationTag
                  If Not [Enum].TryParse(Of IPTCApplicationTag)(fn, iptc) Then
                    Dim exif As RenraRia.Picture.ExifTag
                    If Not [Enum].TryParse(Of RenraRia.Picture.ExifTag)(fn, exif) Then
                      FieldAlias(i) = New Tuple(Of String, String)("", fn)
                    Else
                      FieldAlias(i) = New Tuple(Of String, String)(fn, fn)
                    End If
                  Else
                    FieldAlias(i) = New Tuple(Of String, String)(fn, fn)
                  End If
                End If
              Next
            Else
              ' With saved aliases the array is rebuilt in the table's current field order. A
              ' saved pair whose Item2 equals the field name is reused, other fields get the
              ' defaults above, and pairs for fields the table no longer has drop out. Example:
              ' saved pairs for B and X against fields A and B give a default for A and the saved
              ' pair for B, and X is lost.
              Dim NewFieldAlias(CType(tmp, RenraRia.DataBase.CSV.CSVTable).FieldSet.Count - 1) As Tuple(Of String, String)
              For i As Integer = 0 To NewFieldAlias.Length - 1
                Dim fn As String = CType(tmp, RenraRia.DataBase.CSV.CSVTable).FieldSet(i).Name
                Dim gefunden As Boolean = False
                For a As Integer = 0 To FieldAlias.Length - 1
                  If FieldAlias(a).Item2 = fn Then
                    NewFieldAlias(i) = FieldAlias(a)
                    gefunden = True
                    Exit For
                  End If
                Next
                If Not gefunden Then
                  If String.Compare(fn, "file", True) = 0 OrElse String.Compare(fn, "last access", True) = 0 Then
                    NewFieldAlias(i) = New Tuple(Of String, String)("file", fn)
                  ElseIf String.Compare(fn, "", True) = 0 OrElse String.Compare(fn, "", True) = 0 Then
                    NewFieldAlias(i) = New Tuple(Of String, String)("", fn)
                  Else
                    Dim iptc As IPTCApplicationTag
                    If Not [Enum].TryParse(Of IPTCApplicationTag)(fn, iptc) Then
                      Dim exif As RenraRia.Picture.ExifTag
                      If Not [Enum].TryParse(Of RenraRia.Picture.ExifTag)(fn, exif) Then
                        NewFieldAlias(i) = New Tuple(Of String, String)("", fn)
                      Else
                        NewFieldAlias(i) = New Tuple(Of String, String)(fn, fn)
                      End If
                    Else
                      NewFieldAlias(i) = New Tuple(Of String, String)(fn, fn)
                    End If
                  End If
                End If
              Next
              FieldAlias = Nothing
              FieldAlias = NewFieldAlias
            End If

            ' When a saved batch is loading, no dialog is shown and the rebuilt mapping is kept.
            ' Otherwise the user edits it in the CombineValues dialog, whose result becomes the
            ' final array.
            If _IsLoadingFromFile Then
              ' ReDim to -1 gives an empty array, so the loops below run zero times and the alias
              ' part of the value is built from no pairs.
              If FieldAlias Is Nothing Then ReDim FieldAlias(-1)
            Else
              FieldAlias = RenraRia.Dialog.CombineValues.MakeCombinedValues(My.Application.OpenForms(0),
                                                                            alarray.ToArray, _
                                                                            CType(tmp, RenraRia.DataBase.CSV.CSVTable).FieldSet.FieldNames, _
                                                                            FieldAlias, _
                                                                            False)
            End If
            ' The serialized value is rebuilt between '#' characters from path, separator, code
            ' page and aliases. This is the text Save persists and Load later feeds back into this
            ' setter.
            value = "#" & FilePath & "" & F_Separator & "" & CodePage.ToString & "" & _
                RenraRia.Dialog.CombineValues.
                MakeTupleArray2String(FieldAlias, "-", "<") & "#"
            ' Renames each field to its alias, then initiates key access on file, middle-case and
            ' last access aliases until the first file alias is found. The middle case goes
            ' straight on to the next alias, and once a file alias has been seen no further key
            ' access is initiated.
            If FieldAlias IsNot Nothing Then
              Dim FoundFile As Boolean = False
              For i As Integer = 0 To FieldAlias.Length - 1
                Dim f As Tuple(Of String, String) = FieldAlias(i)
                If FieldAlias(i) IsNot Nothing Then
                  Dim F_Field As RenraRia.DataBase.CSV.CSVTable.CSVField = _
                    CType(tmp, RenraRia.DataBase.CSV.CSVTable).FieldSet(f.Item2)
                  If F_Field IsNot Nothing Then F_Field.Name = f.Item1
                  f = Nothing
                  If Not FoundFile Then
                    Select Case FieldAlias(i).Item1.ToLower
                      Case "file"
                        CType(tmp, RenraRia.DataBase.CSV.CSVTable).InitiateKeyAccess4String(
                          CType(tmp, RenraRia.DataBase.CSV.CSVTable).FieldSet(FieldAlias(i).Item1).Index, True, True)
                        FoundFile = True
                      Case ""
                        CType(tmp, RenraRia.DataBase.CSV.CSVTable).InitiateKeyAccess4String(
                          CType(tmp, RenraRia.DataBase.CSV.CSVTable).FieldSet(FieldAlias(i).Item1).Index, True, True)
                        Continue For
                      Case "last access"
                        CType(tmp, RenraRia.DataBase.CSV.CSVTable).InitiateKeyAccess4String(
                          CType(tmp, RenraRia.DataBase.CSV.CSVTable).FieldSet(FieldAlias(i).Item1).Index, True, True)
                    End Select
                  End If
                End If
              Next
            End If
            ' The code page is read back from the table's field set rather than from the parsed
            ' value, so the stored DataBaseInfo matches what the table actually used.
            Dim v As New DataBaseInfo
            v.File = FilePath
            v.Table = tmp
            v.Alias = FieldAlias
            v.CodePage = CType(tmp, RenraRia.DataBase.CSV.CSVTable).FieldSet.CodePage
            _Data = v
            _Value = value
          ' Mirrors the CSV branch without a separator. The default code page is the system's
          ' default encoding, and a plain path to a missing file opens a file dialog instead of
          ' failing at once.
          Case MiscAction.dBASEImport
            If _ActionIsOpen Then
              Dim dbi As DataBaseInfo = TryCast(_Data, Misc.DataBaseInfo)
              Dim dBASE As RenraRia.DataBase.dBASE.dBASETable = TryCast(_Data, RenraRia.DataBase.dBASE.dBASETable)
              If dbi IsNot Nothing Then
                If dbi.Table IsNot Nothing Then
                  If TypeOf dbi.Table Is IDisposable Then
                    If Not dbi.Table.IsDisposed Then
                      CType(dbi.Table, IDisposable).Dispose()
                    End If
                  End If
                  dbi.Alias = Nothing
                  dbi = Nothing
                End If
              End If
              _Data = Nothing
              _ActionIsOpen = False
            End If

            Dim FieldAlias() As Tuple(Of String, String) = Nothing
            Dim FilePath As String = Nothing
            Dim CodePage As Integer = System.Text.Encoding.Default.CodePage
            If String.IsNullOrWhiteSpace(value) Then
              Using Dat As New OpenFileDialog
                With Dat
                  .Title = ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.ImportdBASEFileTitle)
                  .AddExtension = True
                  .FileName = ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.DBaseFileAnyFilter)
                  .Filter = ""
                  .FilterIndex = 1
                  .CheckFileExists = True
                  Select Case .ShowDialog(Application.OpenForms(0))
                    Case DialogResult.OK
                      Select Case IO.Path.GetExtension(.FileName).ToLower
                        Case ".dbf"
                          FilePath = .FileName
                          value = "#" & .FileName & "#"
                        Case Else
                          FilePath = .FileName
                          value = "#" & .FileName & "#"
                      End Select
                    Case DialogResult.Cancel, DialogResult.Abort
                      RenraRia.MessageBox.Message.Show(ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.ValueIsEmpty), "", RenraRia.MessageBox.eIcon.None, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                      Throw New ApplicationException
                  End Select
                End With
              End Using
            End If
            ' Same '#' parsing as for CSV: the path runs to the first double quote, the file is
            ' re-asked when missing, and the code page and aliases are read the same way.
            If value.StartsWith("#") Then 'check value
              Dim fv As String = value.Substring(1, value.Length - 1).Replace(ChrW(&H205), ChrW(&H1))
              FilePath = fv.Split(""""c)(0).Replace(ChrW(&H1), "#"c)
              If Not IO.File.Exists(FilePath) Then
                RenraRia.MessageBox.Message.Show(String.Format(ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.FileNotExists), FilePath), "", RenraRia.MessageBox.eIcon.None, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                Using Dat As New OpenFileDialog
                  With Dat
                    .Title = ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.ImportdBASEFileTitle)
                    .AddExtension = True
                    .FileName = FilePath
                    .Filter = ""
                    .FilterIndex = 1
                    .CheckFileExists = True
                    Select Case .ShowDialog(Application.OpenForms(0))
                      Case DialogResult.OK
                        Select Case IO.Path.GetExtension(.FileName).ToLower
                          Case ".dbf"
                            FilePath = .FileName
                            value = "#" & .FileName & "#"
                          Case Else
                            FilePath = .FileName
                            value = "#" & .FileName & "#"
                        End Select
                      Case DialogResult.Cancel, DialogResult.Abort
                        RenraRia.MessageBox.Message.Show(ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.ValueIsEmpty), "", RenraRia.MessageBox.eIcon.None, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                        Throw New ApplicationException
                    End Select
                  End With
                End Using
                If Not IO.File.Exists(FilePath) Then Throw New ApplicationException
              End If
              Dim aliases As Integer = value.ToLower.IndexOf("alias")
              If aliases > -1 Then
                Dim Leer As Boolean = False
                Dim CPs As New Text.StringBuilder
                For i As Integer = aliases + 9 To value.Length - 1
                  Dim c As Char = value.Chars(i)
                  Select Case c
                    Case "0"c To "9"c, "a"c To "z"c, "A"c To "Z"c, "-"c, "_"c
                      Leer = True
                      CPs.Append(c)
                    Case Else
                      If Leer Then Exit For
                  End Select
                Next
                Leer = False
                Dim CPNumber As Integer
                If Integer.TryParse(CPs.ToString, CPNumber) Then
                  For Each CP As System.Text.EncodingInfo In System.Text.Encoding.GetEncodings
                    If CP.CodePage = CPNumber Then
                      Leer = True
                      CodePage = CPNumber
                      Exit For
                    End If
                  Next
                Else
                  Dim s As String = CPs.ToString.ToString
                  For Each CP As System.Text.EncodingInfo In System.Text.Encoding.GetEncodings
                    If CP.Name.ToLower = s Then
                      Leer = True
                      CodePage = CP.CodePage
                      Exit For
                    End If
                  Next
                End If
                If Not Leer Then
                  Dim li As New List(Of String)
                  Dim DefItem As String = ""
                  For Each CP As System.Text.EncodingInfo In System.Text.Encoding.GetEncodings
                    li.Add(CP.DisplayName & "(" & CP.CodePage.ToString & ")")
                    If CP.CodePage = 65001 Then DefItem = CP.DisplayName & "(" & CP.CodePage.ToString & ")"
                  Next
                  Dim r As String
                  Do
                    r = RenraRia.Dialog.Listen.ListenAuswahl(My.Application.OpenForms(0), li.ToArray, "", False,
                                                                  DefItem, Nothing)
                    If Not String.IsNullOrEmpty(r) Then
                      For Each CP As System.Text.EncodingInfo In System.Text.Encoding.GetEncodings
                        If CP.DisplayName = r.Substring(0, r.LastIndexOf("("c)) Then
                          CodePage = CP.CodePage
                          Exit For
                        End If
                      Next
                    End If
                  Loop While String.IsNullOrEmpty(r)
                  li.Clear()
                End If
              End If
              Dim alia As Integer = value.ToLower.IndexOf("alias=")
              If alia > -1 Then
                Dim ali As String = value.Substring(alia).Split(""""c)(1)
                FieldAlias = RenraRia.Dialog.CombineValues.MakeString2TupleArray(ali, New String() {"-", ":"}, New String() {"<"}, True)
              End If
            Else
              FilePath = value
              If Not IO.File.Exists(FilePath) Then
                Using Dat As New OpenFileDialog
                  With Dat
                    .Title = ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.ImportdBASEFileTitle)
                    .AddExtension = True
                    .FileName = FilePath
                    .Filter = ""
                    .FilterIndex = 1
                    .CheckFileExists = True
                    Select Case .ShowDialog(Application.OpenForms(0))
                      Case DialogResult.OK
                        Select Case IO.Path.GetExtension(.FileName).ToLower
                          Case ".dbf"
                            FilePath = .FileName
                            value = "#" & .FileName & "#"
                          Case Else
                            FilePath = .FileName
                            value = "#" & .FileName & "#"
                        End Select
                      Case DialogResult.Cancel, DialogResult.Abort
                        RenraRia.MessageBox.Message.Show(ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.ValueIsEmpty), "", RenraRia.MessageBox.eIcon.None, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                        Throw New ApplicationException
                    End Select
                  End With
                End Using
                If Not IO.File.Exists(FilePath) Then
                  Throw New ApplicationException
                End If
              End If
            End If
            ' The table is opened and the code page assigned to its field set before the field
            ' mapping is built from its field names.
            Dim tmp As New RenraRia.DataBase.dBASE.dBASETable(FilePath, False, True, True)
            tmp.FieldSet.CodePage = CodePage
            _ActionIsOpen = True
            Dim alarray As New List(Of String)
            alarray.Add("")
            alarray.Add("")
            alarray.Add("file")
            alarray.Add("")
            alarray.Add("")
            If View._aExifVariables Is Nothing Then Call New View(Me).Dispose()  'preload View._ExifVariables
            For Each av As ListTranslateItem In View._aExifVariables
              alarray.Add(av.Name)
            Next
            alarray.Add("")
            For Each av As ListTranslateItem In View._aIPTCVariables
              alarray.Add(av.Name)
            Next
            If FieldAlias Is Nothing Then
              ReDim FieldAlias(tmp.FieldSet.Count - 1)
              For i As Integer = 0 To tmp.FieldSet.Count - 1
                Dim fn As String = tmp.FieldSet(i).Name
                If String.Compare(fn, "file", True) = 0 OrElse String.Compare(fn, "last access", True) = 0 Then
                  FieldAlias(i) = New Tuple(Of String, String)("file", fn)
                ElseIf String.Compare(fn, "", True) = 0 OrElse String.Compare(fn, "", True) = 0 Then
                  FieldAlias(i) = New Tuple(Of String, String)("", fn)
                Else
                  Dim iptc As IPTCApplicationTag
                  If Not [Enum].TryParse(Of IPTCApplicationTag)(fn, iptc) Then
                    Dim exif As RenraRia.Picture.ExifTag
                    If Not [Enum].TryParse(Of RenraRia.Picture.ExifTag)(fn, exif) Then
                      FieldAlias(i) = New Tuple(Of String, String)("", fn)
                    Else
                      FieldAlias(i) = New Tuple(Of String, String)(fn, fn)
                    End If
                  Else
                    FieldAlias(i) = New Tuple(Of String, String)(fn, fn)
                  End If
                End If
              Next
            Else
              Dim NewFieldAlias(tmp.FieldSet.Count - 1) As Tuple(Of String, String)
              For i As Integer = 0 To NewFieldAlias.Length - 1
                Dim fn As String = tmp.FieldSet(i).Name
                Dim gefunden As Boolean = False
                For a As Integer = 0 To FieldAlias.Length - 1
                  If FieldAlias(a).Item2 = fn Then
                    NewFieldAlias(i) = FieldAlias(a)
                    gefunden = True
                    Exit For
                  End If
                Next
                If Not gefunden Then
                  If String.Compare(fn, "file", True) = 0 OrElse String.Compare(fn, "last access", True) = 0 Then
                    NewFieldAlias(i) = New Tuple(Of String, String)("file", fn)
                  ElseIf String.Compare(fn, "", True) = 0 OrElse String.Compare(fn, "", True) = 0 Then
                    NewFieldAlias(i) = New Tuple(Of String, String)("", fn)
                  Else
                    Dim iptc As IPTCApplicationTag
                    If Not [Enum].TryParse(Of IPTCApplicationTag)(fn, iptc) Then
                      Dim exif As RenraRia.Picture.ExifTag
                      If Not [Enum].TryParse(Of RenraRia.Picture.ExifTag)(fn, exif) Then
                        NewFieldAlias(i) = New Tuple(Of String, String)("", fn)
                      Else
                        NewFieldAlias(i) = New Tuple(Of String, String)(fn, fn)
                      End If
                    Else
                      NewFieldAlias(i) = New Tuple(Of String, String)(fn, fn)
                    End If
                  End If
                End If
              Next
              FieldAlias = Nothing
              FieldAlias = NewFieldAlias
            End If
            If _IsLoadingFromFile Then
              If FieldAlias Is Nothing Then ReDim FieldAlias(-1)
            Else
              FieldAlias = RenraRia.Dialog.CombineValues.MakeCombinedValues(My.Application.OpenForms(0),
                                                                            alarray.ToArray, _
                                                                            tmp.FieldSet.FieldNames, _
                                                                            FieldAlias, _
                                                                            False)
            End If
            ' Same serialized layout as for CSV, without the separator.
            value = "#" & FilePath & "" & CodePage.ToString & "" & _
                    RenraRia.Dialog.CombineValues.
                    MakeTupleArray2String(FieldAlias, "-", "<") & "#"
            If FieldAlias IsNot Nothing Then
              Dim FoundFile As Boolean = False
              For i As Integer = 0 To FieldAlias.Length - 1
                Dim f As Tuple(Of String, String) = FieldAlias(i)
                If FieldAlias(i) IsNot Nothing Then
                  Dim F_Field As RenraRia.DataBase.dBASE.dBASETable.dBASEField = _
                    CType(tmp, RenraRia.DataBase.dBASE.dBASETable).FieldSet(f.Item2)
                  If F_Field IsNot Nothing Then F_Field.Name = f.Item1
                  f = Nothing
                  If Not FoundFile Then
                    Select Case FieldAlias(i).Item1.ToLower
                      Case "file"
                        tmp.InitiateKeyAccess4String(
                          tmp.FieldSet(FieldAlias(i).Item1).Index, True, True)
                        FoundFile = True
                      Case ""
                        tmp.InitiateKeyAccess4String(
                          tmp.FieldSet(FieldAlias(i).Item1).Index, True, True)
                        Continue For
                      Case "last access"
                        tmp.InitiateKeyAccess4String(
                          tmp.FieldSet(FieldAlias(i).Item1).Index, True, True)
                    End Select
                  End If
                End If
              Next
            End If
            Dim v As New DataBaseInfo
            v.File = FilePath
            v.Table = tmp
            v.Alias = FieldAlias
            v.CodePage = tmp.FieldSet.CodePage
            _Data = v
            _Value = value
          ' Turns a protocol target into an ImageList in _Data. Empty input opens a dialog: filter
          ' index 1 selects the INI form, the others a text list. Cancel or Abort shows a message
          ' and throws.
          Case MiscAction.PicSuccess2List, MiscAction.PicError2List, MiscAction.PicAllways2List
            Dim FilePath As String = ""
            Dim Section As String = ""
            ' Left unassigned, this holds ImageList, the first enum member.
            Dim Type As ImageList.ListType
            If String.IsNullOrWhiteSpace(value) Then
              Using Dat As New OpenFileDialog
                With Dat
                  .Title = ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.ProtocolFileTitle)
                  .AddExtension = True
                  .FileName = ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.ProtocolFileName)
                  .Filter = ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.ImageList) & ImageListFilter &
                          ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.TextList) & TextListFilter
                  .FilterIndex = 1
                  .CheckFileExists = True
                  Select Case .ShowDialog(Application.OpenForms(0))
                    Case DialogResult.OK
                      Select Case .FilterIndex
                        Case 1
                          FilePath = .FileName
                          value = "#" & .FileName & "#"
                          Type = ImageList.ListType.ImageList
                        Case 2
                          FilePath = .FileName
                          value = "#" & .FileName & "#"
                          Type = ImageList.ListType.TextFile
                        Case Else
                          FilePath = .FileName
                          value = "#" & .FileName & "#"
                          Type = ImageList.ListType.TextFile
                      End Select
                    Case DialogResult.Cancel, DialogResult.Abort
                      RenraRia.MessageBox.Message.Show(ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.ValueIsEmpty), "", RenraRia.MessageBox.eIcon.None, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                      Throw New ApplicationException
                  End Select
                End With
              End Using
            End If
            Dim Start As Integer
            Dim NextPos As Integer
            ' The path is the first quoted string of the value, or the whole value if it contains
            ' no quote. Start receives the position just past it.
            FilePath = ParseStringValue(value, 0, Start)
            If value.Length > Start Then
              ' Text after the path may carry 'ListType=' and 'Section=' options. The offsets 9
              ' and 8 skip those keywords, ParseNextWord reads the word that follows, and unknown
              ' ListType words keep the current type.
              Dim Index As Integer = value.IndexOf("ListType=", Start, StringComparison.OrdinalIgnoreCase)
              If Index > -1 Then
                Dim w As String = ParseNextWord(value, Index + 9, NextPos).ToLower
                Select Case w
                  Case "image", "picture"
                    Type = ImageList.ListType.ImageList
                  Case "text", "textfile"
                    Type = ImageList.ListType.TextFile
                End Select
              End If
              Select Case Type
                Case ImageList.ListType.ImageList
                  Index = value.IndexOf("Section=", Start, StringComparison.OrdinalIgnoreCase)
                  If Index > -1 Then
                    Section = ParseNextWord(value, Index + 8, NextPos)
                    ' An invalid section name is asked for again with an input box until
                    ' INI.FileBase.TestSectionName accepts it.
                    If Not INI.FileBase.TestSectionName(Section) Then
                      Do
                        INI.FileBase.InvalidSectionNameMessage(value)
                        Section = InputBox(INI.FileBase.InvalidSectionNameMessage(value), "",
                                           Section)
                      Loop While Not INI.FileBase.TestSectionName(Section)
                    End If
                  End If
              End Select
            Else
              ' With nothing after the path, the extension decides: .rtf means the INI form, and
              ' any other extension a text list.
              Select Case IO.Path.GetExtension(FilePath).ToLower
                Case ".rtf"
                  Type = ImageList.ListType.ImageList
                Case Else
                  Type = ImageList.ListType.TextFile
              End Select
            End If
            ' A missing section falls back to the protocol caption resource. Only the INI form
            ' adds the section to _Value.
            If String.IsNullOrEmpty(Section) Then Section = ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.BatchProtocolCaption)
            _Value = "#" & FilePath & "#"
            Select Case Type
              Case ImageList.ListType.ImageList
                _Value &= "" & Section
              Case Else
                _Value &= ""
            End Select
            ' A fresh ImageList with an empty Files list replaces _Data, so names from an earlier
            ' assignment are gone.
            Dim v As New ImageList
            v.StorePath = FilePath
            v.StoreSection = Section
            v.Type = Type
            _Data = v
          ' This action takes no parameter, and the value given is ignored.
          Case MiscAction.GPSDataDelete
        End Select
      End Set
    End Property

    ''' <summary>
    ''' Returns the first run of letters, digits and '_' at or after Start, skipping any other
    ''' characters before it. StartPosNew receives the index of the character that ends the run, or
    ''' s.Length when the run reaches the end or no word is found. Example: for "ListType= image;x"
    ''' with Start 9, the space is skipped, "image" is returned and StartPosNew is 15.
    ''' </summary>
    Public Shared Function ParseNextWord(ByVal s As String, ByVal Start As Integer, Optional ByRef StartPosNew As Integer = -1) As String
      StartPosNew = -1
      Dim w As New Text.StringBuilder
      For i As Integer = Start To s.Length - 1
        Dim c As Char = s.Chars(i)
        Select Case True
          Case Char.IsLetterOrDigit(c), c = "_"c
            w.Append(c)
          Case Else
            If w.Length > 0 Then
              StartPosNew = i
              Exit For
            End If
        End Select
      Next
      ' Also covers input with no word at all, where the loop never set a position.
      If StartPosNew < 0 Then StartPosNew = s.Length
      Return w.ToString
    End Function

    ''' <summary>
    ''' Returns the content of the first double-quoted string at or after Start; the search for the
    ''' closing quote begins just past the opening one. Null or empty input returns at once without
    ''' setting StartPosNew. With no quote the whole string comes back, and an unterminated quote
    ''' returns everything after it.
    ''' </summary>
    Public Shared Function ParseStringValue(ByVal s As String, ByVal Start As Integer, Optional ByRef StartPosNew As Integer = -1) As String
      If String.IsNullOrEmpty(s) Then Return ""
      Dim v As Integer = s.IndexOf(""""c, Start)
      If v < 0 Then
        StartPosNew = s.Length
        Return s
      End If
      Dim v2 As Integer = v
      Do
        Dim v1 As Integer = s.IndexOf(""""c, v2 + 1)
        If v1 < 0 Then
          StartPosNew = s.Length
          Return s.Substring(v + 1, s.Length - (v + 1))
        End If
        ' A closing quote in the last position ends the string, and StartPosNew becomes s.Length.
        If v1 >= s.Length - 1 Then
          StartPosNew = v1 + 1
          Return s.Substring(v + 1, v1 - v - 1)
        End If
        ' A doubled quote is stepped over but kept in the result. Example: for "a""b" X with Start
        ' 0 the result is a""b, with both inner quotes kept, and StartPosNew is 6.
        Select Case s.Chars(v1 + 1)
          Case """"c
            v1 += 1
          Case Else
            StartPosNew = v1 + 1
            Return s.Substring(v + 1, v1 - v - 1)
        End Select
        v2 = v1
      Loop
    End Function


    ''' <summary>
    ''' Example: 75 with minimum 0 and maximum 59 gives 59, and -3 gives 0.
    ''' </summary>
    Private Function LimitRange(ByVal value As Integer, ByVal minimum As Integer, ByVal maximum As Integer) As Integer
      'return value within defined rang
      Return Math.Min(Math.Max(value, minimum), maximum)
    End Function

    ''' <summary>
    ''' Used for GPS seconds, for example 61.5 with 0 and 59.99 gives 59.99.
    ''' </summary>
    Private Function LimitRange(ByVal value As Single, ByVal minimum As Single, ByVal maximum As Single) As Single
      'return value within defined rang
      Return Math.Min(Math.Max(value, minimum), maximum)
    End Function

    ''' <summary>
    ''' Reports whether the current action needs Exif data read: the Exif character-set, GPS, XMP
    ''' AF-area import and the face, pet and AF-area export actions do.
    ''' </summary>
    Public Function ExifRead() As Boolean Implements BatchListItem.ExifRead
      Select Case Action
        Case MiscAction.ExifCharSet2System, MiscAction.ExifCharSet2UTF8,
            MiscAction.GPSDataDBInsert, MiscAction.GPSDataDelete, MiscAction.XMPAFAreaImport,
            MiscAction.XMPFace2PicFile, MiscAction.XMPPet2PicFile, MiscAction.ExifAFArea2PicFile
          Return True
        Case Else
          Return False
      End Select
    End Function

    ''' <summary>
    ''' Only GPS insert and GPS delete report that they write Exif data.
    ''' </summary>
    Public Function ExifWrite() As Boolean Implements BatchListItem.ExifWrite
      Select Case Action
        Case MiscAction.GPSDataDBInsert, MiscAction.GPSDataDelete
          Return True
        Case Else
          Return False
      End Select
    End Function

    ''' <summary>
    ''' Names the IPTC tag the action works on. Only TimeShift has one, TimeCreated.
    ''' </summary>
    Public Function IPTCVariable() As String Implements BatchListItem.IPTCVariable
      Select Case Action
        Case MiscAction.TimeShift
          Return IPTCApplicationTag.TimeCreated.ToString
        Case Else
          Return ""
      End Select
    End Function

    ''' <summary>
    ''' True for the IPTC character-set conversions and for the face, pet and AF-area export
    ''' actions.
    ''' </summary>
    Public Function IPTCRead() As Boolean Implements BatchListItem.IPTCRead
      Select Case Action
        Case MiscAction.IPTCCharSetToISO8859_1, MiscAction.IPTCCharSetToISO8859_15, MiscAction.IPTCCharSetToMacintoshWestEurope, MiscAction.IPTCCharSetToSystem, MiscAction.IPTCCharSetToUTF8,
            MiscAction.XMPFace2PicFile, MiscAction.XMPPet2PicFile, MiscAction.ExifAFArea2PicFile
          Return True
        Case Else
          Return False
      End Select
    End Function

    ''' <summary>
    ''' Only the IPTC character-set conversions report that they write IPTC data.
    ''' </summary>
    Public Function IPTCWrite() As Boolean Implements BatchListItem.IPTCWrite
      Select Case Action
        Case MiscAction.IPTCCharSetToISO8859_1, MiscAction.IPTCCharSetToISO8859_15, MiscAction.IPTCCharSetToMacintoshWestEurope, MiscAction.IPTCCharSetToSystem, MiscAction.IPTCCharSetToUTF8
          Return True
        Case Else
          Return False
      End Select
    End Function

    ''' <summary>
    ''' True for the two face-region conversions and the three export actions.
    ''' </summary>
    Public Function XMPRead() As Boolean Implements BatchListItem.XMPRead
      Select Case Action
        Case MiscAction.XMPFaceMP2MWG, MiscAction.XMPFaceMWG2MP,
            MiscAction.XMPFace2PicFile, MiscAction.XMPPet2PicFile, MiscAction.ExifAFArea2PicFile
          Return True
        Case Else
          Return False
      End Select
    End Function

    ''' <summary>
    ''' True for XMP delete, tile import, AF-area import and the two face-region conversions.
    ''' </summary>
    Public Function XMPWrite() As Boolean Implements BatchListItem.XMPWrite
      Select Case Action
        Case MiscAction.XMPDelete
          Return True
        Case MiscAction.XMPImportTile
          Return True
        Case MiscAction.XMPAFAreaImport
          Return True
        Case MiscAction.XMPFaceMP2MWG, MiscAction.XMPFaceMWG2MP
          Return True
        Case Else
          Return False
      End Select
    End Function

    ''' <summary>
    ''' Any action other than NoAction counts as writing, whatever the per-block flags say.
    ''' </summary>
    Public Function Write() As Boolean Implements BatchListItem.Write
      Return Not Action.Equals(MiscAction.NoAction)
    End Function

    ''' <summary>
    ''' True only while Load replays the setters. The CSV and dBASE branches of the Value setter
    ''' then skip the field-mapping dialog.
    ''' </summary>
    Dim _IsLoadingFromFile As Boolean = False

    ' Dateitypen der Bildlisten (wie IxteRio.Forms.ImportImageListDialogs sie liest) für den Protokolldialog
    Private Const ImageListFilter As String = " (*.ini,*.meta)|*.ini;*.meta|"
    ''' <summary>
    ''' ImageListFilter ends with '|', so the two constants join into one two-entry filter. The
    ''' protocol dialog maps its index 1 to the INI form and index 2 to a text list.
    ''' </summary>
    Private Const TextListFilter As String = " (*.txt,*.list)|*.txt;*.list"

    ''' <summary>
    ''' Parses a record of the form "BatchMisc|action|value" as written by Save. Fewer than three
    ''' parts, or another first part, returns Nothing. If the Value setter throws, its message is
    ''' shown when it is not empty and the raw text is stored in _Value directly, so the record
    ''' still loads. The Finally resets _IsLoadingFromFile on every path, including the early
    ''' returns.
    ''' </summary>
    Public Function Load(ByVal Item As String) As BatchListItem Implements BatchListItem.Load
      Try
        _IsLoadingFromFile = True
        If String.IsNullOrEmpty(Item) Then Return Nothing
        Dim Parts() As String = Item.Split(New Char() {"|"c})
        If Parts.Length < 3 OrElse Parts(0) <> "BatchMisc" Then Return Nothing
        ' Action is assigned before Value, because setting Action clears _Value.
        Action = CInt(Parts(1))
        Try
          ' Chr(255) and Chr(254) are turned back into CR and LF, reversing Save.
          Value = Parts(2).Replace(Chr(255), ChrW(13)).Replace(Chr(254), ChrW(10))
        Catch ex As Exception
          If Not String.IsNullOrEmpty(ex.Message) Then
            RenraRia.MessageBox.Message.Show(ex.Message, "", RenraRia.MessageBox.eIcon.None, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
          End If
          ' The fallback skips all parsing, so _Data keeps whatever the failed setter left there.
          _Value = Parts(2).Replace(Chr(255), ChrW(13)).Replace(Chr(254), ChrW(10))
        End Try
        Return Me
      Finally
        _IsLoadingFromFile = False
      End Try
    End Function

    ''' <summary>
    ''' Writes the action as its integer value and the raw _Value. CR becomes Chr(255) and LF
    ''' becomes Chr(254), so the record stays on one line and Load can restore both.
    ''' </summary>
    Public Function Save() As String Implements BatchListItem.Save
      Return "BatchMisc|" & _
        CInt(Action).ToString & _
        "|" & _
        _Value.Replace(ChrW(&HD), Chr(255)).Replace(ChrW(&HA), Chr(254))
    End Function

    ''' <summary>
    ''' TimeShift adds the tolerance resource text before the value. Other actions trim trailing
    ''' spaces and dashes from the joined text.
    ''' </summary>
    Public Overrides Function ToString() As String
      Select Case _Action
        Case MiscAction.TimeShift
          Return "Action: " & Action.ToString & "" & ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.TimeTolerance) & "" & _Value
        Case Else
          Return ("Action: " & Action.ToString & "" & _Value).TrimEnd(" "c, "-"c)
      End Select
    End Function

    ''' <summary>
    ''' Fixed orange background for every entry of this class. Assignments are ignored, as for the
    ''' other three colours.
    ''' </summary>
    Public Property BackColor As System.Drawing.Color Implements RenraRia.Dialog.Routinen.ListBasics.ColorListItem.BackColor
      Get
        Return System.Drawing.Color.Orange
      End Get
      Set(ByVal value As System.Drawing.Color)

      End Set
    End Property

    ''' <summary>
    ''' Fixed black text; the setter ignores assignments.
    ''' </summary>
    Public Property ForeColor As System.Drawing.Color Implements RenraRia.Dialog.Routinen.ListBasics.ColorListItem.ForeColor
      Get
        Return System.Drawing.Color.Black
      End Get
      Set(ByVal value As System.Drawing.Color)

      End Set
    End Property

    ''' <summary>
    ''' Fixed orange-red background while selected; the setter ignores assignments.
    ''' </summary>
    Public Property SelectedBackColor As System.Drawing.Color Implements RenraRia.Dialog.Routinen.ListBasics.ColorListItem.SelectedBackColor
      Get
        Return System.Drawing.Color.OrangeRed
      End Get
      Set(ByVal value As System.Drawing.Color)

      End Set
    End Property

    ''' <summary>
    ''' Fixed white text while selected; the setter ignores assignments.
    ''' </summary>
    Public Property SelectedForeColor As System.Drawing.Color Implements RenraRia.Dialog.Routinen.ListBasics.ColorListItem.SelectedForeColor
      Get
        Return System.Drawing.Color.White
      End Get
      Set(ByVal value As System.Drawing.Color)

      End Set
    End Property

    Dim _Index As Integer
    ''' <summary>
    ''' Stores whatever position is assigned, without checks.
    ''' </summary>
    Public Property Index As Integer Implements BatchListItem.Index
      Get
        Return _Index
      End Get
      Set(ByVal value As Integer)
        _Index = value
      End Set
    End Property
  End Class
End Namespace
