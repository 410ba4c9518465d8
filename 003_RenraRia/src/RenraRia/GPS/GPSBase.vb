' Stores time-stamped GPS records in a directory as one pair of files per year: a .dat file
' holding a BinaryFormatter-serialized array of BaseIndex entries, each giving a day of the year,
' camera-group bits and the byte Position and Length of that day's set, and a .tmp file holding
' the raw records those entries point into. The constructor scans the directory for years that
' have both files. LoadTable must load one year's index before LoadDay can pick a set for a day
' and read its records into DayRecords. AddTable, RemoveBaseIndex and RemoveRecords each read the
' index and data, write a new data file and a .new index, then swap them in through a fixed delete
' and rename sequence that keeps the previous index as .old. DeleteFile and RenameFile retry on IO
' errors so that swap tolerates files that are briefly locked.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports System.Threading

Namespace RenraRia.GPS

  ''' <summary>A GPS database.</summary>
  Partial Public Class GPSBase : Implements IDisposable

    ''' <summary>The database directory.</summary>
    Protected _BaseDir As String
    ''' <summary>List of available years.</summary>
    Protected _Years As List(Of Integer)
    ''' <summary>List of available records.</summary>
    Protected _YearIndex() As BaseIndex
    ''' <summary>Current table records.</summary>
    Protected _CurrentIndex As BaseIndex
    ''' <summary>Current table loaded year.</summary>
    Protected _CurrentYear As Integer
    ''' <summary>Delta time.</summary>
    Protected _MaxDelta As TimeSpan

    ''' <summary>Object for locking.</summary>
    Protected oFileSystemAction As Object

    ''' <summary>Incremental base name.</summary>
    Protected Shared ReadOnly DataBaseDirName As String = "GPSRecords"

    ''' <summary>Opens the database kept in BaseDir (one .dat index and one data file a year) and lists its years.</summary>
    ''' <param name="BaseDir">The database directory; it must exist.</param>
    Public Sub New(BaseDir As String)
      _BaseDir = BaseDir
      _Years = New List(Of Integer)
      oFileSystemAction = New Object
      ' The year list starts empty and OpenBase fills it from the directory as it is at
      ' construction time.
      OpenBase()
    End Sub

    ''' <summary>Init folder, looking for all the available years.</summary>
    Public Sub OpenBase()
      ' Only files named by an integer year qualify, and only when a data file with the same name
      ' and a .tmp extension sits beside the .dat index; e.g. 2021.dat with 2021.tmp adds 2021,
      ' while notes.dat or a lone 2022.dat is skipped.
      Dim dd() As String = Directory.GetFiles(_BaseDir, "*.dat")
      Dim Y, Base As Integer
      For Base = 0 To dd.GetUpperBound(0)
        If Integer.TryParse(IO.Path.GetFileNameWithoutExtension(dd(Base)), Y) AndAlso System.IO.File.Exists(IO.Path.ChangeExtension(dd(Base), "tmp")) Then
          _Years.Add(Y)
        End If
      Next
      ' Sorted so Years returns the years in ascending order.
      _Years.Sort()

    End Sub


    ''' <summary>Delta time</summary>
    Public Property DeltaTime As TimeSpan
      Get
        Return _MaxDelta
      End Get
      Set
        _MaxDelta = Value
      End Set
    End Property

    ''' <summary>List the available sets</summary>
    Public ReadOnly Property Years As Integer()
      Get
        ' ToArray returns a copy, so callers cannot change the internal list.
        Return _Years.ToArray
      End Get
    End Property

    ''' <summary>Is this Year present?</summary>
    Public Function HasYear(Year As Integer) As Boolean
      Return _Years.IndexOf(Year) > -1
    End Function

    ''' <summary>The number of existing sets</summary>
    Public ReadOnly Property SetsOfYear As Integer
      Get
        ' Counts the entries of the index loaded by LoadTable; zero before any year has loaded.
        If _YearIndex IsNot Nothing Then Return _YearIndex.Length Else Return 0
      End Get
    End Property

    ''' <summary>Get a time stamp for an existing set</summary>
    Default Public ReadOnly Property YearItem(idx As Integer) As BaseIndex
      Get
        ' Requests before a load, or with an index out of range, return Nothing rather than
        ' throwing.
        If _YearIndex Is Nothing Then Return Nothing
        If idx >= 0 AndAlso idx < _YearIndex.Length Then Return _YearIndex(idx)
        Return Nothing
      End Get
    End Property

    ''' <summary>Load a Set</summary>
    Public Function LoadTable(Year As Integer, Optional ByRef MessageTxt As String = Nothing) As Boolean
      ' Years not found by OpenBase are refused without touching the disk.
      If Not HasYear(Year) Then Return False
      ' A year already loaded is not read again, so changes written since by AddTable or the
      ' Remove methods are not seen until another year is loaded.
      If Year = _CurrentYear Then Return True
      _CurrentYear = Year
      ' The day chosen by LoadDay belonged to the previous year, so it is dropped.
      _CurrentIndex = Nothing
      Try
        Using fs As New FileStream(IO.Path.Combine(_BaseDir, Year.ToString & ".dat"), FileMode.Open, FileAccess.Read)
          Dim bf As New BinaryFormatter()
          ' The whole .dat file is one serialized BaseIndex array, one entry per day and
          ' camera-group combination.
          _YearIndex = CType(bf.Deserialize(fs), BaseIndex())
          fs.Close()
        End Using
      Catch ex As Exception
        MessageTxt = ex.Message
        ' Zero marks no year as loaded, which LoadDay checks; _YearIndex keeps whatever it held
        ' before.
        _CurrentYear = Nothing
        Return False
      End Try
      Return True
    End Function

    ''' <summary>The records of the day loaded by LoadDay.</summary>
    Public ReadOnly Property DayRecords As Record()
      Get
        ' Holds the records read by the last successful LoadDay.
        Return _CurrentIndex.Records
      End Get
    End Property

    ''' <summary>Load all relevant records, given the day and time span</summary>
    ''' <param name="CameraGroups">The camera groups.</param>
    ''' <param name="DayOfYear">The day of the year.</param>
    ''' <param name="IsExact">Set to False when a set has been found.</param>
    Public Function LoadDay(CameraGroups As UInteger, DayOfYear As Integer, Optional ByRef IsExact As Boolean = False) As Boolean
      ' Zero _CurrentYear means no LoadTable has succeeded, so the function returns False.
      If _CurrentYear = Nothing Then Return Nothing
      Dim Result2 As BaseIndex
      Dim Result1 As BaseIndex
      Dim b2 As Boolean
      Dim b1 As Boolean
      ' IsExact stays True only when no set matches, in which case the function returns False.
      IsExact = True
      For Idx As Integer = 0 To _YearIndex.GetUpperBound(0)
        ' An entry matches when its day equals DayOfYear and either side has camera groups zero or
        ' the two bit masks share a bit; e.g. a request of &H6 matches an entry with &H2 or with
        ' 0, but not one with &H1.
        If (CameraGroups = 0 OrElse _YearIndex(Idx).CameraGroups = 0 OrElse (_YearIndex(Idx).CameraGroups And CameraGroups) <> 0) AndAlso _YearIndex(Idx).DayOfYear = DayOfYear Then
          If _YearIndex(Idx).CameraGroups = 0 Then
            ' Group-zero entries are kept as a fallback; the loop goes on, so the last such entry
            ' in index order wins.
            Result2 = _YearIndex(Idx) : b2 = True : IsExact = False
          ElseIf CameraGroups <> 0 Then
            ' The first entry with a specific overlapping mask wins outright and ends the search;
            ' with a request of 0 such entries match but are never recorded, so only group-zero
            ' entries can be chosen.
            Result1 = _YearIndex(Idx) : b1 = True : IsExact = False
            Exit For
          End If
        End If
      Next
      ' A specific match takes precedence over a group-zero fallback.
      If b1 Then
        _CurrentIndex = Result1
      ElseIf b2 Then
        _CurrentIndex = Result2
      Else
        ' With no matching set, _CurrentIndex keeps the value left by LoadTable or the previous
        ' LoadDay.
        Return Nothing
      End If

      Using fs As New FileStream(IO.Path.Combine(_BaseDir, _CurrentYear.ToString & ".tmp"), FileMode.Open, FileAccess.Read)
        Using br As New BinaryReader(fs)
          ' Position and Length are byte offsets in the .tmp file, so the record count is Length
          ' divided by the marshalled record size; e.g. with 24-byte records a Length of 96 gives
          ' 4 records and UpB 3.
          Dim UpB As Integer = CType(_CurrentIndex.Length \ Marshal.SizeOf(GetType(Record)), Integer) - 1
          Dim array(UpB) As Record
          ' Seeking to the set's start is required because the sets of every day share the one
          ' data file.
          fs.Position = _CurrentIndex.Position
          Dim Idx As Integer = 0
          Try
            For Idx = 0 To UpB
              array(Idx).Read(br)
            Next
          Catch
            ' A failed read cuts the array to the records read so far; a failure on the first
            ' record leaves an empty array.
            ReDim Preserve array(Idx - 1)
          End Try
          ' The records are stored on _CurrentIndex, which DayRecords returns.
          _CurrentIndex.Records = array
          br.Close()
        End Using
        fs.Close()
      End Using
      Return True
    End Function

    ''' <summary>Add a Set</summary>
    ''' <param name="Table">The array of records</param>
    ''' <param name="CameraGroups">A bitwise</param>
    Public Function AddTable(Table() As Record, CameraGroups As UInteger, Optional ByRef MessageTxt As String = Nothing, Optional ByRef RecordsAdded As Integer = Nothing) As Boolean

      ' An empty or missing table returns False and leaves RecordsAdded untouched.
      If Table Is Nothing OrElse Table.Length = 0 Then Return Nothing

      ' Sorting first makes each year and day group time ordered, since the grouping keeps input
      ' order.
      Array.Sort(Table, Function(x, y) Date.Compare(x.Time, y.Time))

      For I As Integer = 0 To Table.GetUpperBound(0)
        ' Every record is stamped with the set's camera groups before it is stored.
        Table(I).CameraGroups = CameraGroups
      Next

      ' RecordsAdded counts only records newly stored, summed over all years.
      RecordsAdded = 0

      ' Regroup the records by year.
      Dim lst As List(Of Tuple(Of Integer, Record())) = MakeYearLists(Table)

      ' To be performed year by year.
      For Idx As Integer = 0 To lst.Count - 1
        Dim FS As FileStream = Nothing
        ' For each year, DestinationFN is the data file (year.tmp) and DestinationIdxFN its index
        ' (year.dat).
        Dim DestinationFN As String = IO.Path.Combine(_BaseDir, lst(Idx).Item1.ToString() & ".tmp")
        Dim DestinationIdxFN As String = IO.Path.ChangeExtension(DestinationFN, "dat")

        Dim NewIdxList As New List(Of BaseIndex)
        Try
          Dim BR As BinaryReader = Nothing
          Try
            ' For an existing year the old index is loaded and the old data file stays open for
            ' reading, because unchanged sets are copied from it; for a new year FS stays Nothing,
            ' since every entry then carries its records in memory.
            If HasYear(lst(Idx).Item1) Then
              Using fsIdx As New FileStream(DestinationIdxFN, FileMode.Open, FileAccess.Read)
                Dim bf As New BinaryFormatter()
                NewIdxList.AddRange(CType(bf.Deserialize(fsIdx), BaseIndex()))
                NewIdxList.TrimExcess()
                fsIdx.Close()
              End Using
              FS = New FileStream(DestinationFN, FileMode.Open, FileAccess.Read)
              BR = New BinaryReader(FS)
            Else
              FS = Nothing
            End If
            ' The year's new records are split by day; each day group is merged into its matching
            ' set or becomes a new set.
            Dim lst1 As List(Of Tuple(Of Integer, Record())) = MakeDayLists(lst(Idx).Item2)
            For Idx1 As Integer = 0 To lst1.Count - 1
              Dim SearchTime As Tuple(Of Integer, Record()) = lst1(Idx1)
              ' An existing set is reused only when its camera groups equal the new ones exactly;
              ' an overlapping but different mask starts a separate set for the same day.
              Dim Item1 As Integer = NewIdxList.FindIndex(Function(x) x.CameraGroups = CameraGroups AndAlso x.DayOfYear = SearchTime.Item1)
              If Item1 >= 0 Then
                ' The stored records of the matching set are read back so the new ones can be
                ' merged; a read failure keeps the records read so far.
                FS.Position = NewIdxList(Item1).Position
                Dim RecCount As Integer = CInt(NewIdxList(Item1).Length \ Marshal.SizeOf(GetType(Record)))
                Dim Recs As New List(Of Record)(RecCount)
                Try
                  For Idx2 As Integer = 0 To RecCount - 1
                    Recs.Add(Record.Create(BR))
                  Next
                Catch
                End Try
                For Idx2 As Integer = 0 To SearchTime.Item2.GetUpperBound(0)
                  Dim SearchRecord As Record = SearchTime.Item2(Idx2)
                  ' A record is skipped when one with the same Time is already in the set,
                  ' including records added earlier in this call; e.g. a day holding 10:00 and
                  ' 10:05 that receives 10:05 and 10:10 gains only 10:10, and RecordsAdded rises
                  ' by 1.
                  If Recs.FindIndex(Function(x) Date.Compare(x.Time, SearchRecord.Time) = 0) <= -1 Then
                    Recs.Add(SearchRecord)
                    RecordsAdded += 1
                  End If
                Next
                Recs.Sort(Function(x, y) Date.Compare(x.Time, y.Time))
                ' The entry is read out, given its merged records and stored back; a non-Nothing
                ' Records tells the writer below to write this set from memory.
                Dim BIC As BaseIndex = NewIdxList(Item1)
                BIC.Records = Recs.ToArray
                NewIdxList(Item1) = BIC
              Else
                Dim BIC As New BaseIndex
                BIC.CameraGroups = CameraGroups
                BIC.DayOfYear = SearchTime.Item1
                BIC.Records = SearchTime.Item2
                ' Position and Length of -1 are placeholders that the writer replaces; records of
                ' a new day are not checked against each other for equal times.
                BIC.Position = -1
                BIC.Length = -1
                NewIdxList.Add(BIC)
                RecordsAdded += SearchTime.Item2.Length
              End If
            Next
            ' Sort by day of the year/CamerGroups
            NewIdxList.Sort(AddressOf ComparerDate)

            Try
              ' All sets are written afresh into a scratch file named by the year with the
              ' extension emptied; the live files stay as they are until the renames below.
              Using FSDest As New FileStream(IO.Path.ChangeExtension(DestinationFN, ""), FileMode.Create, FileAccess.Write)
                Try
                  Using BW As New BinaryWriter(FSDest)
                    Dim BI As BaseIndex
                    Dim BC As Integer
                    Dim RemLen As Long
                    For I1 As Integer = 0 To NewIdxList.Count - 1
                      BI = NewIdxList(I1)
                      ' Sets untouched by this call have no Records and are copied byte for byte
                      ' from the old data file in 4096-byte blocks.
                      If BI.Records Is Nothing Then ' Write from the source file
                        FS.Position = BI.Position
                        BI.Position = FSDest.Position
                        RemLen = BI.Length
                        Dim BB(4095) As Byte
                        While True
                          BC = FS.Read(BB, 0, CInt(Math.Min(RemLen, BB.Length)))
                          FSDest.Write(BB, 0, BC)
                          RemLen -= BC
                          ' Copying stops after Length bytes or at the end of the source, so a
                          ' truncated source yields a shorter set.
                          If RemLen = 0 Then Exit While
                          If FS.Position >= FS.Length Then Exit While
                        End While
                        ' Flushing before reading FSDest.Length makes the new Length the exact
                        ' byte count written for this set.
                        FSDest.Flush(True)
                        BI.Length = FSDest.Length - BI.Position
                      Else ' Write from memory
                        BI.Position = FSDest.Position
                        Try
                          For I2 As Integer = 0 To BI.Records.GetUpperBound(0)
                            BI.Records(I2).Write(BW)
                          Next
                        Catch
                        End Try
                        ' The BinaryWriter buffers, so both flushes are needed before
                        ' FSDest.Length reflects this set's records.
                        BW.Flush()
                        FSDest.Flush(True)
                        BI.Length = FSDest.Length - BI.Position
                      End If
                      ' Storing BI back keeps its new Position and Length for the index written
                      ' next.
                      NewIdxList(I1) = BI
                    Next
                    BW.Close()
                  End Using
                Catch ex As Exception
                  MessageTxt = DestinationFN & ": " & ex.Message
                  Return False
                Finally
                  FSDest.Close()
                End Try
              End Using

            Catch ex As Exception
              MessageTxt = DestinationFN & ": " & ex.Message
              Return False
            End Try
            Try
              ' The new index goes to year.new and only becomes the live .dat during the rename
              ' sequence.
              Using FSDest As New FileStream(IO.Path.ChangeExtension(DestinationFN, "new"), FileMode.Create, FileAccess.Write)
                Dim bf As New BinaryFormatter()
                bf.Serialize(FSDest, NewIdxList.ToArray)
                FSDest.Flush(True)
                FSDest.Close()
              End Using
            Catch ex As Exception
              MessageTxt = DestinationFN & ": " & ex.Message
              Return False
            End Try
          Finally
            ' Closing the readers here releases the old data file before it is deleted below.
            If BR IsNot Nothing Then
              BR.Close()
              Try : BR.Dispose() : Catch : Finally : BR = Nothing : End Try
            End If
          End Try
        Finally
          If FS IsNot Nothing Then
            FS.Close()
            Try : FS.Dispose() : Catch : Finally : FS = Nothing : End Try
          End If
        End Try
        '---
        Dim ErrorIdx As Integer = 0
        Try
          ' ErrorIdx records the step reached, so the message tells which delete or rename failed.
          ErrorIdx = 1
          ' The previous .old is removed first because File.Move throws when its destination
          ' already exists.
          DeleteFile(IO.Path.ChangeExtension(DestinationFN, "old"))
          ErrorIdx = 2
          ' The old data file is deleted, the old index is kept as year.old, the scratch data file
          ' becomes year.tmp and year.new becomes year.dat; the sleeps give the file system time
          ' between steps.
          DeleteFile(DestinationFN)
          Thread.Sleep(500)
          ErrorIdx = 3
          RenameFile(DestinationFN, IO.Path.ChangeExtension(DestinationFN, ""))
          ErrorIdx = 4
          RenameFile(DestinationIdxFN, IO.Path.ChangeExtension(DestinationFN, "old"))
          Thread.Sleep(500)
          ErrorIdx = 5
          RenameFile(IO.Path.ChangeExtension(DestinationFN, ""), DestinationFN)
          ErrorIdx = 6
          RenameFile(IO.Path.ChangeExtension(DestinationFN, "new"), DestinationIdxFN)
        Catch ex As Exception
          MessageTxt = DestinationFN & ": " & ErrorIdx.ToString & " " & ex.Message
          ' Returning here leaves earlier years already committed, and later years are not
          ' processed.
          Return False
        End Try
      Next
      Return True

    End Function

    ''' <summary>Remove Indexes from a given year.</summary>
    ''' <param name="Year">The year.</param>
    ''' <param name="items">The indexes to remove.</param>
    ''' <returns>The number of removed indexes.</returns>
    Public Function RemoveBaseIndex(Year As Integer, ParamArray items() As BaseIndex) As Integer
      ' An unknown year, no items, missing files, an empty index, no match or any IO failure all
      ' return 0.
      If Not HasYear(Year) Then Return Nothing
      If items Is Nothing OrElse items.Length = 0 Then Return Nothing
      Dim YearFN As String = IO.Path.Combine(_BaseDir, Year.ToString & ".tmp")
      Dim DestinationIdxFN As String = IO.Path.ChangeExtension(YearFN, "dat")
      Dim IndexList As New List(Of BaseIndex)
      Dim RemovedIndexes As Integer = 0
      Try
        If System.IO.File.Exists(YearFN) AndAlso System.IO.File.Exists(DestinationIdxFN) Then
          Try
            Using fs As New FileStream(DestinationIdxFN, FileMode.Open, FileAccess.Read)
              Dim bf As New BinaryFormatter()
              IndexList.AddRange(CType(bf.Deserialize(fs), BaseIndex()))
              IndexList.TrimExcess()
              fs.Close()
            End Using
            If IndexList.Count = 0 Then
              Return Nothing
            End If
          Catch ex As Exception
            Return Nothing
          End Try
          Dim lst As New List(Of Integer)
          For Idx As Integer = 0 To items.GetUpperBound(0)
            Dim SearchIndex As BaseIndex = items(Idx)
            ' Matching uses BaseIndex.Equals against the stored entries.
            Dim Index As Integer = IndexList.FindIndex(Function(x) x.Equals(SearchIndex))
            If Index >= 0 Then lst.Add(Index)
          Next
          If lst.Count = 0 Then
            Return Nothing
          End If
          lst.Sort()
          ' The result is the number of matched items.
          RemovedIndexes = lst.Count
          ' Removing from the highest position down keeps the remaining positions valid while the
          ' list shrinks.
          For I2 As Integer = IndexList.Count - 1 To 0 Step -1
            If lst.IndexOf(I2) > -1 Then IndexList.RemoveAt(I2)
          Next
          IndexList.TrimExcess()
          Try
            Using fsSource As New FileStream(YearFN, FileMode.Open, FileAccess.Read)
              Using brSource As New BinaryReader(fsSource)
                Using fsDest As New FileStream(IO.Path.ChangeExtension(YearFN, ""), FileMode.Create, FileAccess.Write)
                  Using bwDest As New BinaryWriter(fsDest)
                    Dim CurrRec As BaseIndex
                    Dim RemLen As Long
                    Dim TotRead As Long
                    ' Surviving sets are copied into the scratch file one after another, so the
                    ' space of removed sets is dropped and each Position and Length is recomputed;
                    ' e.g. sets at 0 (96 bytes), 96 (48) and 144 (72) with the middle one removed
                    ' become 0 (96) and 96 (72).
                    For I1 As Integer = 0 To IndexList.Count - 1
                      CurrRec = IndexList(I1)
                      RemLen = CurrRec.Length
                      fsSource.Position = CurrRec.Position
                      CurrRec.Position = fsDest.Position
                      TotRead = CurrRec.Length
                      Dim B(4095) As Byte
                      While True
                        Dim Byt As Integer = fsSource.Read(B, 0, CInt(Math.Min(TotRead, B.Length)))
                        fsDest.Write(B, 0, Byt)
                        TotRead -= Byt
                        If TotRead = 0 Then Exit While
                        If fsSource.Position >= fsSource.Length Then Exit While
                      End While
                      bwDest.Flush()
                      fsDest.Flush(True)
                      CurrRec.Length = fsDest.Length - CurrRec.Position
                      IndexList(I1) = CurrRec
                    Next
                    brSource.Close()
                    fsSource.Close()
                    bwDest.Close()
                    fsDest.Close()
                  End Using
                End Using
              End Using
            End Using
          Catch ex As Exception
            Return Nothing
          End Try
          Try
            ' As in AddTable, the new index is written as year.new and swapped in by the same
            ' rename sequence.
            Using fs As New FileStream(IO.Path.ChangeExtension(YearFN, "new"), FileMode.Create, FileAccess.Write)
              Dim bf As New BinaryFormatter()
              bf.Serialize(fs, IndexList.ToArray)
              fs.Flush(True)
              fs.Close()
            End Using
          Catch ex As Exception
            Return Nothing
          End Try
          '---
          Dim ErrorIdx As Integer = 0
          Try
            ErrorIdx = 1
            ' Deleting .old first lets year.dat be renamed to it, as File.Move fails on an
            ' existing destination.
            DeleteFile(IO.Path.ChangeExtension(YearFN, "old"))
            ErrorIdx = 2
            DeleteFile(YearFN)
            Thread.Sleep(500)
            ErrorIdx = 3
            RenameFile(YearFN, IO.Path.ChangeExtension(YearFN, ""))
            ErrorIdx = 4
            RenameFile(DestinationIdxFN, IO.Path.ChangeExtension(YearFN, "old"))
            Thread.Sleep(500)
            ErrorIdx = 5
            RenameFile(IO.Path.ChangeExtension(YearFN, ""), YearFN)
            ErrorIdx = 6
            RenameFile(IO.Path.ChangeExtension(YearFN, "new"), DestinationIdxFN)
          Catch ex As Exception
            Return Nothing
          End Try

        Else
          Return Nothing
        End If
      Catch ex As Exception
        Return Nothing
      Finally

      End Try
      Return RemovedIndexes
    End Function

    ''' <summary>Remove records from a given year.</summary>
    ''' <param name="Year">The year.</param>
    ''' <param name="items">The indexes holding the positions of the records to remove.</param>
    ''' <returns>The number of removed records.</returns>
    Public Function RemoveRecords(Year As Integer, ParamArray items() As BaseIndex) As Integer
      ' Returns 0 on the same conditions as RemoveBaseIndex; otherwise the number of records
      ' removed.
      If Not HasYear(Year) Then Return Nothing
      If items Is Nothing OrElse items.Length = 0 Then Return Nothing
      Dim YearFN As String = IO.Path.Combine(_BaseDir, Year.ToString & ".tmp")
      Dim DestinationIdxFN As String = IO.Path.ChangeExtension(YearFN, "dat")
      Dim IndexList As New List(Of BaseIndex)
      Dim RemovedIndexes As Integer = 0
      Try
        If System.IO.File.Exists(YearFN) AndAlso System.IO.File.Exists(DestinationIdxFN) Then
          Try
            Using fs As New FileStream(DestinationIdxFN, FileMode.Open, FileAccess.Read)
              Dim bf As New BinaryFormatter()
              IndexList.AddRange(CType(bf.Deserialize(fs), BaseIndex()))
              IndexList.TrimExcess()
              fs.Close()
            End Using
            If IndexList.Count = 0 Then
              Return Nothing
            End If
          Catch ex As Exception
            Return Nothing
          End Try
          Dim lst As New List(Of Integer)
          For Idx As Integer = 0 To items.GetUpperBound(0)
            Dim SearchIndex As BaseIndex = items(Idx)
            ' Only items whose ActionIndex lists zero-based record positions within the set are
            ' used.
            If SearchIndex.ActionIndex IsNot Nothing AndAlso SearchIndex.ActionIndex.Length <> 0 Then
              Dim Index As Integer = IndexList.FindIndex(Function(x) x.Equals(SearchIndex))
              If Index >= 0 Then
                lst.Add(Index)
                Dim BIC As BaseIndex = IndexList(Index)
                ' The positions are copied onto the stored entry, which marks that set for
                ' rewriting below.
                BIC.ActionIndex = SearchIndex.ActionIndex
                IndexList(Index) = BIC

              End If
            End If
          Next
          If lst.Count = 0 Then
            Return Nothing
          End If
          lst.Sort()
          Try
            Using fsSource As New FileStream(YearFN, FileMode.Open, FileAccess.Read)
              Using brSource As New BinaryReader(fsSource)
                Using fsDest As New FileStream(IO.Path.ChangeExtension(YearFN, ""), FileMode.Create, FileAccess.Write)
                  Using bwDest As New BinaryWriter(fsDest)
                    Dim CurrRec As BaseIndex
                    Dim RemLen As Long
                    For I1 As Integer = 0 To IndexList.Count - 1
                      CurrRec = IndexList(I1)
                      RemLen = CurrRec.Length
                      fsSource.Position = CurrRec.Position
                      CurrRec.Position = fsDest.Position
                      ' Sets without positions are copied unchanged.
                      If CurrRec.ActionIndex Is Nothing OrElse CurrRec.ActionIndex.Length = 0 Then
                        Dim B(4095) As Byte
                        Dim BC As Integer
                        While True
                          BC = fsSource.Read(B, 0, CInt(Math.Min(RemLen, B.Length)))
                          fsDest.Write(B, 0, BC)
                          RemLen -= BC
                          If RemLen = 0 Then Exit While
                          If fsSource.Position >= fsSource.Length Then Exit While
                        End While

                      Else
                        Dim RecSize As Integer = Marshal.SizeOf(GetType(Record))
                        Dim Recs As New List(Of Record)
                        Try
                          ' The loop steps down from RemLen - 1 by one record size per read; e.g.
                          ' with 24-byte records a 96-byte set runs for 95, 71, 47 and 23, reading
                          ' 4 records.
                          For I2 As Long = RemLen - 1 To 0 Step -RecSize
                            Recs.Add(Record.Create(brSource))
                          Next
                        Catch
                        End Try
                        Recs.TrimExcess()
                        ' Positions are sorted and removed from the highest down so earlier
                        ' removals do not shift later ones; e.g. {2, 0} removes original records 2
                        ' and 0, whereas removing 0 first would make 2 hit the original record 3.
                        Array.Sort(CurrRec.ActionIndex)
                        For I2 As Integer = CurrRec.ActionIndex.GetUpperBound(0) To 0 Step -1
                          Dim IIdx As Integer = CurrRec.ActionIndex(I2)
                          ' Positions outside the set are ignored and not counted.
                          If IIdx < 0 OrElse IIdx >= Recs.Count Then Continue For
                          RemovedIndexes += 1
                          Recs.RemoveAt(IIdx)
                        Next
                        ' The remaining records are written back in their stored order.
                        For I2 As Integer = 0 To Recs.Count - 1
                          Recs(I2).Write(bwDest)
                        Next
                        Recs.Clear()
                      End If
                      bwDest.Flush()
                      fsDest.Flush(True)
                      ' Length shrinks by the bytes of the removed records.
                      CurrRec.Length = fsDest.Length - CurrRec.Position
                      IndexList(I1) = CurrRec
                    Next
                    brSource.Close()
                    fsSource.Close()
                    bwDest.Close()
                    fsDest.Close()
                  End Using
                End Using
              End Using
            End Using
          Catch ex As Exception
            Return Nothing
          End Try
          Try
            Using fs As New FileStream(IO.Path.ChangeExtension(YearFN, "new"), FileMode.Create, FileAccess.Write)
              Dim bf As New BinaryFormatter()
              bf.Serialize(fs, IndexList.ToArray)
              fs.Flush(True)
              fs.Close()
            End Using
          Catch ex As Exception
            Return Nothing
          End Try
          '---
          Dim ErrorIdx As Integer = 0
          Try
            ErrorIdx = 1
            DeleteFile(IO.Path.ChangeExtension(YearFN, "old"))
            ErrorIdx = 2
            DeleteFile(YearFN)
            Thread.Sleep(500)
            ErrorIdx = 3
            RenameFile(YearFN, IO.Path.ChangeExtension(YearFN, ""))
            ErrorIdx = 4
            RenameFile(DestinationIdxFN, IO.Path.ChangeExtension(YearFN, "old"))
            Thread.Sleep(500)
            ErrorIdx = 5
            RenameFile(IO.Path.ChangeExtension(YearFN, ""), YearFN)
            ErrorIdx = 6
            RenameFile(IO.Path.ChangeExtension(YearFN, "new"), DestinationIdxFN)
          Catch ex As Exception
            Return Nothing
          End Try

        Else
          Return Nothing
        End If
      Catch ex As Exception
        Return Nothing
      Finally

      End Try
      Return RemovedIndexes
    End Function


    ''' <summary>
    ''' Deletes a file. Necessary to work with OneDrive, because it sometimes takes too long to erase.
    ''' </summary>
    Public Shared Sub DeleteFile(fileName As String)
      ' Up to 50 attempts 100 ms apart, about five seconds, on IOException; other exceptions pass
      ' through at once, and a missing file is not an error.
      Dim nRepeat As Integer = 50
      While True
        Try
          If System.IO.File.Exists(fileName) Then System.IO.File.Delete(fileName)
          Exit While
        Catch ex As IOException
          nRepeat -= 1
          If nRepeat = 0 Then
            ' After the last attempt the IOException is passed to the caller.
            Throw ex
          End If
          Thread.Sleep(100)
        End Try
      End While
    End Sub

    ''' <summary>
    ''' Renames a file. Necessary to work with OneDrive, because it sometimes takes too long to erase.
    ''' </summary>
    Public Shared Sub RenameFile(srcFile As String, dstFile As String)
      ' Same retry scheme as DeleteFile; a missing source is skipped silently, and an existing
      ' destination makes File.Move raise IOException, which is retried until the attempts run
      ' out.
      Dim nRepeat As Integer = 50
      While True
        Try
          If System.IO.File.Exists(srcFile) Then System.IO.File.Move(srcFile, dstFile)
          Exit While
        Catch ex As IOException
          nRepeat -= 1
          If nRepeat = 0 Then
            Throw ex
          End If
          Thread.Sleep(100)
        End Try
      End While
    End Sub

    ''' <summary>Regroups the (time sorted) records by year.</summary>
    Private Shared Function MakeYearLists(Table() As Record) As List(Of Tuple(Of Integer, Record()))
      ' GroupBy keeps groups in order of first appearance and elements in input order, so a
      ' time-sorted table yields years in ascending order with records still time ordered.
      Return Table.GroupBy(Function(x) x.Time.Year).Select(Function(g) Tuple.Create(g.Key, g.ToArray())).ToList()
    End Function

    ''' <summary>Regroups the (time sorted) records of one year by the day of the year.</summary>
    Private Shared Function MakeDayLists(Table() As Record) As List(Of Tuple(Of Integer, Record()))
      ' Grouping by DayOfYear alone holds because the input belongs to a single year.
      Return Table.GroupBy(Function(x) x.Time.DayOfYear).Select(Function(g) Tuple.Create(g.Key, g.ToArray())).ToList()
    End Function

    ''' <summary>
    ''' Returns 1 when x should follow y, giving days descending, then camera groups descending;
    ''' e.g. day 12 sorts before day 5, and on the same day mask 4 before mask 1; equal keys return
    ''' 0.
    ''' </summary>
    Private Function ComparerDate(x As BaseIndex, y As BaseIndex) As Integer
      If x.DayOfYear < y.DayOfYear Then
        Return 1
      ElseIf x.DayOfYear > y.DayOfYear Then
        Return -1
      ElseIf x.CameraGroups < y.CameraGroups Then
        Return 1
      ElseIf x.CameraGroups > y.CameraGroups Then
        Return -1
      Else
        Return Nothing
      End If
    End Function

#Region " IDisposable Support "

    ''' <summary>Has Dispose been called?</summary> 
    Public ReadOnly Property Disposed() As Boolean

    ' Overloads Sub Dispose(Disposing as boolean), where Disposing indicate if it has been 
    ' called by user code and must thus dispose all managed ressources, else if it
    ' has been called by the runtime as the result of the object being garbage collected.
    ' Never call this function directly, if it must be ere-entrant.
    Protected Overridable Overloads Sub Dispose(ByVal Disposing As Boolean)
      ' A second call does nothing.
      If Disposed Then Exit Sub
      ' Dispose of your ressources here
      If Disposing Then
        ' This was called by user code
        ' In addition, to disposing your own class ressources you should
        ' call the .Dispose() method of any of its member objects that has
        ' such a method, depending on the kind of the member object you may
        ' also have to set it to Nothing (and remove handlers for events,
        ' so they won't get called later and neither prevent it from being garbage
        ' collected, if it is never set to nothing)
        _YearIndex = Nothing
        ' Only the in-memory indexes are released; every file stream is opened and closed within a
        ' single method, so there is nothing else to close.
        _CurrentIndex = Nothing
      Else
        ' This was called by the object's destructor
        ' Protect this part of code if necessary
      End If
      ' Set on both paths so Disposed reports True afterwards.
      _Disposed = True
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
      ' Call Dispose() to dispose of ressources manually and promptly. 
      Dispose(True)
      GC.SuppressFinalize(Me) ' relevant only in dervide class WithFinalize
    End Sub

#End Region
  End Class

End Namespace
