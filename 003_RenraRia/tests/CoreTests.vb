Imports System.Text
Imports System.Threading

' Tests of the main program's core (area 1-CORE): INI files, language texts, error container,
' dBASE/CSV tables and GPS tracks. Each test writes its own small files into a temp folder.
Public Class CoreTests
    ''' <summary>
    ''' Code page 1252 is used both to write the test files and to read them back, so the bytes on
    ''' disk match the strings the assertions compare; the table tests pass the same number 1252 to
    ''' CSVTable.
    ''' </summary>
    Private Shared ReadOnly Latin1 As Encoding = Encoding.GetEncoding(1252)

    ''' <summary>
    ''' Each call makes its own folder under the temp path, named by a fresh GUID, so tests never
    ''' share files; with content Nothing only the path is returned and no file is written, for
    ''' tests that write the bytes themselves or only want the folder.
    ''' </summary>
    Private Shared Function TempFile(name As String, content As String) As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "core-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim file As String = Path.Combine(dir, name)
        If content IsNot Nothing Then IO.File.WriteAllText(file, content, Latin1)
        Return file
    End Function

    <Fact>
    Public Sub IniFileIsLoadedChangedAndSavedAgain()
        ' The input has a comment line before any section, section Zeta ahead of Alpha, a key with
        ' a trailing comment, and a quoted value that holds a semicolon.
        Dim file As String = TempFile("test.cfg", String.Join(vbCrLf, {
            "; head", "[Zeta]", "b=2", "a=1 ;first", "[Alpha]", "q=""x;y"""}))

        Dim cfg As New INI.FileBase(file)
        Assert.True(cfg.LoadSuccess)
        Dim zeta As INI.Section = cfg.Item("Zeta")
        Assert.Equal("1", zeta.KeyExt("a", ""))
        Assert.Equal("first", zeta("a"))
        ' The quotes are dropped and the semicolon inside them stays part of the value instead of
        ' starting a comment.
        Assert.Equal("x;y", cfg.Item("Alpha").KeyExt("q", ""))

        zeta.Key("c") = "3"
        zeta("b") = "second"
        zeta.KeySort()
        cfg.SectionAdd("Mid", True)
        cfg.Key("m") = "with ;semicolon"
        cfg.SectionDelete("Alpha")
        cfg.SectionSort(1)
        Assert.True(cfg.IsChanged)
        ' A successful save must clear IsChanged, which the next line checks.
        Assert.True(cfg.Save(False))
        Assert.False(cfg.IsChanged)

        Dim again As New INI.FileBase(file)
        Assert.Equal(New String() {"", "Mid", "Zeta"}, CType(again.Sections(), String()))
        Assert.Equal(New String() {"a", "b", "c"}, again.Item("Zeta").KeyNames())
        Assert.Equal("second", again.Item("Zeta")("b"))
        Assert.Equal("with ;semicolon", again.Item("Mid").KeyExt("m", ""))
        ' The comment that stood before the first section must still be the first line of the
        ' saved text.
        Assert.Equal("; head", again.SaveToMemory().Split({vbCrLf}, StringSplitOptions.None)(0))
    End Sub

    <Fact>
    Public Sub QuotedValuesKeepTheirTextOverSaveAndReload()
        Dim file As String = TempFile("quotes.cfg", String.Join(vbCrLf, {"[S]", """a;b""", "open=""abc"}))
        Dim cfg As New INI.FileBase(file)
        Assert.Equal("abc", cfg.Item("S").KeyExt("open", ""))
        cfg.Item("S").Key("one") = """"
        cfg.Item("S").Key("two") = "a""""b"
        Assert.True(cfg.Save(True))

        Dim again As New INI.FileBase(file)
        With again.Item("S")
            Assert.Equal("a;b", .Keys()(0).Value)
            Assert.Equal("abc", .KeyExt("open", ""))
            Assert.Equal("""", .KeyExt("one", ""))
            Assert.Equal("a""""b", .KeyExt("two", ""))
        End With
    End Sub

    <Fact>
    Public Sub ReLoadKeepsTheActiveSectionAndTheSectionsOfAFailedLoad()
        Dim file As String = TempFile("reload.cfg", "[S]" & vbCrLf & "a=1")
        Dim cfg As New INI.FileBase(file)
        ' The active section is set before ReLoad so the test can show that ReLoad keeps it:
        ' cfg.Key("b") then lands in S.
        cfg.Section = "S"
        IO.File.WriteAllText(file, "[S]" & vbCrLf & "a=2", Latin1)
        cfg.ReLoad()
        cfg.Key("b") = "3"
        Assert.Equal("3", cfg.Item("S").KeyExt("b", ""))

        ' With the file gone, ReLoad fails, and the sections loaded before must stay, so a still
        ' reads 2 from the first reload.
        IO.File.Delete(file)
        cfg.ReLoad()
        Assert.Equal("2", cfg.Item("S").KeyExt("a", ""))
    End Sub

    <Fact>
    Public Sub PlaceholderWithoutClosingCharacterIsResolved()
        ' The placeholder lacks its closing brace and is still expected to be replaced, giving x
        ' followed by Environment.SystemDirectory.
        Dim cfg As INI.FileBase = INI.FileBase.FromString("[S]")
        Assert.Equal("x" & Environment.SystemDirectory, cfg.Normalize("x{windir"))
    End Sub

    <Fact>
    Public Sub FolderPlaceholdersAreReplacedByTheDataAndTheProgramFolder()
        Const regKey As String = "HKEY_CURRENT_USER\Software\ALRITRA Software\Free Fillet"
        ' The registry value is the data folder that {FFData} stands for; the test expects {FF} to
        ' be that value with its last two folders removed, C:\Data\Ini\FreeFile giving C:\Data.
        Microsoft.Win32.Registry.SetValue(regKey, "FilePath", "C:\Data\Ini\FreeFile")
        Try
            Dim cfg As INI.FileBase = INI.FileBase.FromString("[S]")
            Assert.Equal("C:\Data\Ini\FreeFile\x.ini", cfg.Normalize("{FFData}\x.ini"))
            Assert.Equal("C:\Data\x.ini", cfg.Normalize("{FF}\x.ini"))
        Finally
            ' The whole subtree the test wrote to is removed, and False keeps DeleteSubKeyTree
            ' from throwing if it is already gone.
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\ALRITRA Software", False)
        End Try
    End Sub

    <Fact>
    Public Sub StructuredDataPutsSubKeysOfAnotherPrefixUnderTheGivenKey()
        Dim s As INI.Section = INI.FileBase.FromString("[S]").Item("S")
        ' The keys come in under the prefix Other/ and must be stored under the given key instead,
        ' so Other/X becomes Pos/X and Other/Y becomes Pos/Y.
        s.KeyObjectStructuredData("Pos") = {New INI.Key("Other/X", "1"), New INI.Key("Other/Y", "2")}
        Assert.Equal(New String() {"Pos/X", "Pos/Y"}, s.KeyNames())
        Assert.Equal("2", s.KeyExt("Pos/Y", ""))
    End Sub

    <Fact>
    Public Sub IniReadFromAStreamReportsAMissingSection()
        Dim data As Byte() = Latin1.GetBytes("[S]" & vbCrLf & "a=1")
        ' Both stream constructors are checked, the second with an explicit length equal to the
        ' whole buffer; each must read the same section.
        For Each cfg As INI.FileBase In {New INI.FileBase(New MemoryStream(data), Nothing), New INI.FileBase(New MemoryStream(data), data.Length, Nothing)}
            Assert.Equal("1", cfg.Item("S").KeyExt("a", ""))
            ' Asking for an absent section returns Nothing and puts exactly one error into the
            ' file's error container, which the next line counts.
            Assert.Null(cfg.Item("Missing"))
            Assert.Equal(1, cfg.Error.Count())
        Next
    End Sub

    <Fact>
    Public Sub KeyFindTakesWildcardsOrRegularExpressions()
        Dim cfg As INI.FileBase = INI.FileBase.FromString("[S]" & vbCrLf & "EscSeq.A=1" & vbCrLf & "EscSeq.B=2" & vbCrLf & "Other=3")
        Dim s As INI.Section = cfg.Item("S")
        ' With True the pattern is a wildcard: * matches all three keys, and EscSeq.* matches only
        ' the two with that prefix, so its dot is taken as a plain character.
        Assert.Equal(3, s.KeyFind("*", True).Length)
        Assert.Equal(2, s.KeyFind("EscSeq.*", True).Length)
        ' With False the pattern is a regular expression, so ^O matches only the name that starts
        ' with O.
        Assert.Equal(New String() {"Other"}, INI.Key.ConvertToNameArray(s.KeyFind("^O", False)))
    End Sub

    <Fact>
    Public Sub AutoSaveWritesAChangedFile()
        Dim file As String = TempFile("auto.cfg", "[S]" & vbCrLf & "a=1")
        Dim cfg As New INI.FileBase(file)
        Dim modified As Boolean = False
        AddHandler cfg.AutoSaveModified, Sub(s, e) modified = (e.Action = INI.INIEventArgs.EventAction.AutoSaveModified)
        cfg.SaveInterval = 1
        cfg.AutoSave = True
        Assert.True(modified)

        cfg.Item("S").Key("a") = "2"
        Dim waited As Integer = 0
        ' The loop waits up to 30 seconds in 100 ms steps for the auto save to write the change
        ' and clear IsChanged, so a save that never comes fails the assertion instead of hanging
        ' the test.
        Do While cfg.IsChanged AndAlso waited < 30000
            Thread.Sleep(100) : waited += 100
        Loop
        ' Auto save is switched off before the file is read, so no later save runs while the test
        ' reads it or after the test ends.
        cfg.AutoSave = False
        Assert.Contains("a=2", IO.File.ReadAllText(file, Latin1))
    End Sub

    ''' <summary>A locale file as LanguageResourceBase reads it (its File property opens the keyed INI.File).</summary>
    Private Class LocaleFile
        Inherits RenraRia.Localization.LanguageResourceBase
        Public Sub New(file As String)
            _INI = New INI.FileBase(file)
        End Sub
    End Class

    <Fact>
    Public Sub LanguageTextsComeFromTheCulturesSection()
        Dim file As String = TempFile("RenraRia.wpres_ini", String.Join(vbCrLf, {
            "[Viewer/de]", "Title=Bildbetrachter", "[Viewer]", "Title=Viewer"}))
        Dim locale As New LocaleFile(file)

        Dim section As INI.Section = locale.LoadResourceDataSection("de-DE", "Viewer")
        Assert.Equal("Viewer/de", section.Name)
        ' Title is in the section and is taken from it; Close is not, so its default text is
        ' passed through unchanged.
        Assert.Equal(New String() {"Bildbetrachter", "Schließen"},
                     RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(section, {"Title", "Close"}, {"Titel", "Schließen"}))
        Assert.Equal("Viewer", locale.LoadResourceDataSection("fr-FR", "Viewer").Name)
    End Sub

    ' Built-in texts asked for with an empty culture name, as a culture switch asks for the defaults under the culture's
    ' section of the locale file, and as the start asks under the invariant culture (LANG=C): each class gives its texts.
    <Fact>
    Public Sub BuiltInTextsAreGivenForAnEmptyCultureName()
        ' Each class must give a non-empty set of texts for the empty culture name with Nothing as
        ' the second argument.
        Assert.NotEmpty(frmWPIPTC.GetLocalResources("", Nothing))
        Assert.NotEmpty(clsProgramStart.GetLocalResources("", Nothing))
        Assert.NotEmpty(RenraRia.Picture.PCD.GetLocalResources("", Nothing))
        Assert.NotEmpty(ExifView.GetLocalResources("", Nothing))
    End Sub

    ' HTML text: ampersands in prose before a later semicolon, which name no character, are kept as they stand.
    <Fact>
    Public Sub HtmlTextWithTwoAmpersandsBeforeASemicolonIsDecoded()
        ' Neither ampersand starts a character name that the following semicolon closes, so the
        ' decoded text must equal the input.
        Assert.Equal("Tom & Jerry & friends; more", RenraRia.HTML.BaseTag.DecodeHTMLText("Tom & Jerry & friends; more"))
    End Sub

    <Fact>
    Public Sub ErrorContainerCollectsAndRaisesErrors()
        Dim errors As New ErrorContainer("test")
        Dim raised As New List(Of ErrorSingle)
        AddHandler errors.OnError, Sub(e) raised.Add(e)

        ' The file name is a fresh GUID, so the load must fail, and its error must land in the
        ' container passed in rather than in the file's own.
        Dim cfg As New INI.FileBase(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".ini"), errors)
        Assert.False(cfg.LoadSuccess)
        Assert.Equal(1, errors.Count())
        ' The object the OnError event handed out must be the very one the container stores.
        Assert.Same(errors(0), raised.Single())
        Assert.Equal(-2147221494, errors(0).Number)

        ' an installed handler that answers False keeps the error out of the container
        errors.InstallErrhandler(Function(e) False)
        ' The handler answers False, so this error must not be stored and the count stays 1.
        errors.Raise(5, "handled", "", "")
        ' The handler is removed again, so errors raised later are stored as before.
        errors.ClearErrhandler()
        Assert.Equal(1, errors.Count())
        errors.Clear()
        Assert.Equal(0, errors.Count())
    End Sub

    <Fact>
    Public Sub ErrorRaisedOnTheDebugRootIsKept()
        ' Debug.Switch is shared state; the Finally block switches it off so later tests do not
        ' run with it on.
        RenraRia.Debug.Switch = RenraRia.Debug.SwitchPosition.On
        Try
            Dim root As ErrorContainer = RenraRia.Debug.Root
            ' Both overloads of Raise are used, a number with a text and a ready ErrorSingle, and
            ' each error must be kept in Root.
            root.Raise(7, "on root")
            root.Raise(New ErrorSingle(8, "single"))
            Assert.Contains(root.Errors(), Function(e) e.Number = 7)
            Assert.Contains(root.Errors(), Function(e) e.Number = 8)
        Finally
            RenraRia.Debug.Switch = RenraRia.Debug.SwitchPosition.Off
        End Try
    End Sub

    <Fact>
    Public Sub ErrorWithoutCauseIsWrittenInFullAndInHex()
        ' The plain form writes the number as 255, and the hex form writes the same number as FF;
        ' the fields are separated by pipes.
        Dim e As New ErrorSingle(255, "text", "maker")
        Assert.Equal("255|text|maker)(", e.ToString(True))
        Assert.Equal("FF|text|maker)|", e.ToStringHex())
    End Sub

    ''' <summary>A dBASE III file: NAME C(10), AGE N(5); the second record is deleted.</summary>
    Private Shared Function DbfBytes() As Byte()
        ' The first four header bytes are taken as they stand; the record count follows as a
        ' four-byte little-endian number, here 2.
        Dim b As New List(Of Byte) From {3, 124, 1, 1}
        b.AddRange(BitConverter.GetBytes(2I))
        b.AddRange(BitConverter.GetBytes(CShort(32 + 2 * 32 + 1)))
        ' Record length: one deletion flag byte plus the field widths 10 and 5, 16 in all.
        b.AddRange(BitConverter.GetBytes(CShort(1 + 10 + 5)))
        ' Twenty zero bytes fill the file header up to 32: 4 + 4 + 2 + 2 + 20.
        b.AddRange(New Byte(19) {})
        For Each f In {Tuple.Create("NAME", "C"c, 10), Tuple.Create("AGE", "N"c, 5)}
            ' Each field descriptor is 32 bytes, with the name from offset 0, the type letter at
            ' offset 11 and the width at offset 16.
            Dim d(31) As Byte
            Encoding.ASCII.GetBytes(f.Item1).CopyTo(d, 0)
            d(11) = AscW(f.Item2) : d(16) = CByte(f.Item3)
            b.AddRange(d)
        Next
        b.Add(&HD)
        b.AddRange(Encoding.ASCII.GetBytes(" Anna         42*Bert          7"))
        ' The record data ends with the end-of-file marker 0x1A.
        b.Add(&H1A)
        Return b.ToArray()
    End Function

    <Fact>
    Public Sub DBaseTableIsReadFoundByKeyAndWritten()
        Dim file As String = TempFile("people.dbf", Nothing)
        IO.File.WriteAllBytes(file, DbfBytes())

        Using t As New RenraRia.DataBase.dBASE.dBASETable(file, False, False, True)
            Assert.Equal(2L, t.RecordCount)
            Assert.Equal(New String() {"NAME", "AGE"}, t.FieldSet.FieldNames())
            Assert.Equal("Anna", t(0)("NAME"))
            Assert.Equal(42L, t(0).ValueExt("AGE", 0L))
            Assert.True(t(1).IsDeleted)
            ' A string key on NAME is set up, and the lookup in the next line finds the lowercase
            ' search text at position 0.
            t.InitiateKeyAccess4String(t.FieldSet("NAME").Index, True, True)
            Assert.Equal(0L, t.FindByKey("anna").Position)
            t(0)("AGE") = 43
        End Using

        Using t As New RenraRia.DataBase.dBASE.dBASETable(file, True, True, False)
            Assert.Equal(43L, t(0)("AGE"))
            ' The deleted record can still be read by its index.
            Assert.Equal("Bert", t(1)("NAME"))
        End Using
    End Sub

    <Fact>
    Public Sub DBaseObjectKeySearchKeepsItsFieldWhenAStringKeySearchIsSetUp()
        Dim file As String = TempFile("people.dbf", Nothing)
        IO.File.WriteAllBytes(file, DbfBytes())
        Using t As New RenraRia.DataBase.dBASE.dBASETable(file, True, True, False)
            ' The object key on AGE is set up first and must keep its field after the string key
            ' on NAME is added, so both lookups below find position 0.
            t.InitiateKeyAccess(t.FieldSet("AGE").Index)
            t.InitiateKeyAccess4String(t.FieldSet("NAME").Index, True, True)
            Assert.Equal(0L, t.FindByKey(CObj(42L)).Position)
            Assert.Equal(0L, t.FindByKey("anna").Position)
        End Using
    End Sub

    Private Class DBaseFolderWithATable : Inherits RenraRia.DataBase.dBASE.dBASENative
        ''' <summary>
        ''' The table list is set straight into _Tables after the base constructor, so the test sees
        ''' the names exactly as given, dot included.
        ''' </summary>
        Public Sub New(folder As String) ' the names as its folder search left them (the pattern is hidden here)
            MyBase.New(folder)
            _Tables = {"sales.2020"}
        End Sub
    End Class

    <Fact>
    Public Sub DBaseFolderKeepsTableNamesWithADotOnTheSecondAsk()
        Dim db As New DBaseFolderWithATable(Path.GetTempPath())
        ' A name with a dot must come back whole, and TableExists must find it under that full
        ' name.
        Assert.Equal({"sales.2020"}, db.Tables())
        Assert.True(db.TableExists("sales.2020"))
    End Sub

    <Fact>
    Public Sub CsvTableIsRead()
        Dim file As String = TempFile("people.csv", "Name;Age" & vbCrLf & "Anna;42" & vbCrLf & """Bert; jr."";7" & vbCrLf)
        Using t As New RenraRia.DataBase.CSV.CSVTable(file, 1252)
            Assert.Equal(New String() {"Name", "Age"}, t.FieldSet.FieldNames())
            Assert.Equal(2L, t.RecordCount)
            Assert.Equal("Anna", t(0).ValueExt("Name", ""))
            ' The Age field is read with an Integer default, and the value comes back as 7.
            Assert.Equal(7, t(1).ValueExt("Age", 0))
            Assert.Equal("Bert; jr.", t(1).ValueExt("Name", ""))
        End Using
    End Sub

    <Fact>
    Public Sub CsvDecimalWithANumberFormatTakesANegativeValueAndRefusesText()
        Dim fs As New RenraRia.DataBase.FieldSet(Nothing)
        ' With the invariant culture as format, the comma is a group separator and the point the
        ' decimal mark.
        fs.AddRAW(New RenraRia.DataBase.CSV.CSVTable.CSVField("Amount", GetType(Decimal), fs) With {.FormatProvider = Globalization.CultureInfo.InvariantCulture})
        ' The text -1,234.5 must validate and give -1234.5 as a Decimal, the sign kept.
        Dim negative As New RenraRia.DataBase.CSV.CSVRecord(fs, New Object() {"-1,234.5"}, 0)
        Assert.True(negative.ValidateValues())
        Assert.Equal(-1234.5D, negative(0))
        ' Text that is no number must fail validation.
        Assert.False(New RenraRia.DataBase.CSV.CSVRecord(fs, New Object() {"n/a"}, 1).ValidateValues())
    End Sub

    <Fact>
    Public Sub CsvTableWithASemicolonIsCreatedSavedAndLoadedAgain()
        Dim file As String = TempFile("people.csv", Nothing), saved As String = Path.ChangeExtension(file, ".2.csv")
        ' Create writes a table with only the two field names, a semicolon as separator and code
        ' page 1252.
        RenraRia.DataBase.CSV.CSVTable.Create(file, {New RenraRia.DataBase.CSV.CSVTable.CSVField("Name", GetType(String)),
                                                     New RenraRia.DataBase.CSV.CSVTable.CSVField("Age", GetType(Integer))}, ";"c, 1252)
        Using t As New RenraRia.DataBase.CSV.CSVTable(file, 1252)
            Assert.Equal(New String() {"Name", "Age"}, t.FieldSet.FieldNames())
            t.RecordAdd("Anna", 42)
            ' The table is saved under a second name, so the reload below reads what Save wrote
            ' rather than what Create wrote.
            Assert.True(t.Save(saved))
        End Using
        Using t As New RenraRia.DataBase.CSV.CSVTable(saved, 1252)
            ' The reloaded table must find the semicolon as its separator again.
            Assert.Equal(";"c, t.Separator)
            Assert.Equal("Anna", t(0).ValueExt("Name", ""))
            Assert.Equal(42, t(0).ValueExt("Age", 0))
        End Using
    End Sub

    <Fact>
    Public Sub CsvFieldsStayWhenTheBeforeChangeEventRefusesTheirClear()
        Dim file As String = TempFile("people.csv", "Name;Age" & vbCrLf & "Anna;42" & vbCrLf)
        Using t As New RenraRia.DataBase.CSV.CSVTable(file, 1252)
            ' Setting Handled in BeforeChangeStructure refuses the change, so Clear must leave
            ' both fields in place.
            AddHandler t.FieldSet.BeforeChangeStructure, Sub(e) e.Handled = True
            t.FieldSet.Clear()
            Assert.Equal(New String() {"Name", "Age"}, t.FieldSet.FieldNames())
        End Using
    End Sub

    <Fact>
    Public Sub CompareGreaterSelectsNumbersAndDatesAboveTheConstant()
        Dim fs As New RenraRia.DataBase.FieldSet(Nothing)
        For Each f In {"N", "D", "T"}
            fs.AddRAW(New RenraRia.DataBase.CSV.CSVTable.CSVField(f, Nothing, fs))
        Next
        ' The three fields have no type set; the record holds the integer 5, the double 2.5 and a
        ' date.
        Dim rec As New RenraRia.DataBase.CSV.CSVRecord(fs, New Object() {5, 2.5, #5/1/2020#}, 0)
        Dim greater = RenraRia.DataBase.CompareRecord.eOperator.Greater
        Assert.True(New RenraRia.DataBase.CompareRecord.CompareInteger(0, 3, greater).Test(rec))
        Assert.True(New RenraRia.DataBase.CompareRecord.CompareDouble(1, 1.5, greater).Test(rec))
        Assert.True(New RenraRia.DataBase.CompareRecord.CompareDateTime(2, #1/1/2020#, greater).Test(rec))
        Assert.False(New RenraRia.DataBase.CompareRecord.CompareInteger(0, 7, greater).Test(rec))
    End Sub

    <Fact>
    Public Sub GpxTrackFileIsRead()
        ' The two track points stand in the file in the reverse order of their times.
        Dim file As String = TempFile("track.gpx", String.Join(vbCrLf, {
            "<?xml version=""1.0"" encoding=""UTF-8""?><gpx version=""1.1"" creator=""test"">",
            "<trk><trkseg>",
            "<trkpt lat=""48.5"" lon=""11.25""><ele>520</ele><time>2020-05-01T10:00:00Z</time></trkpt>",
            "<trkpt lat=""48.25"" lon=""11.5""><ele>510</ele><time>2020-05-01T09:00:00Z</time></trkpt>",
            "</trkseg></trk></gpx>"}))

        Using track As RenraRia.GPS.Import.Import = RenraRia.GPS.Import.Import.CreateImport(file)
            Assert.IsType(Of RenraRia.GPS.Import.GPXImport)(track)
            Assert.Equal(2, track.Count)
            ' StartTime is the earlier of the two times, which belongs to the second point in the
            ' file.
            Assert.Equal(#5/1/2020 9:00:00 AM#, track.StartTime)
            ' The first point of Tracks() is the earlier one (48.25, 11.5, 510), so the points are
            ' expected in time order, not file order.
            Dim first As RenraRia.GPS.Record = track.Tracks()(0)
            Assert.Equal(48.25, first.Latitude)
            Assert.Equal(11.5, first.Longitude)
            Assert.Equal(510.0F, first.Altitude)
        End Using
    End Sub

    ' KML gives longitude first ("lon,lat,alt"); the placemark's time is read from its name here.
    <Fact>
    Public Sub KmlPlacemarkIsRead()
        ' The coordinates 11.25,48.5,520 must give latitude 48.5 and longitude 11.25, and the time
        ' is expected to be read from the placemark name.
        Dim file As String = TempFile("track.kml", String.Join(vbCrLf, {
            "<?xml version=""1.0"" encoding=""UTF-8""?>",
            "<kml xmlns=""http://www.opengis.net/kml/2.2""><Document>",
            "<Placemark><name>Pos -05-01T10:00:00 2020</name><Point><coordinates>11.25,48.5,520</coordinates></Point></Placemark>",
            "</Document></kml>"}))

        Using track As RenraRia.GPS.Import.Import = RenraRia.GPS.Import.Import.CreateImport(file)
            Assert.IsType(Of RenraRia.GPS.Import.KMLImport)(track)
            Dim point As RenraRia.GPS.Record = track.Tracks()(0)
            Assert.Equal(#5/1/2020 10:00:00 AM#, point.Time)
            Assert.Equal(48.5, point.Latitude)
            Assert.Equal(11.25, point.Longitude)
            Assert.Equal(520.0F, point.Altitude)
        End Using
    End Sub

    <Fact>
    Public Sub NmeaTrackFileIsRead()
        ' Two RMC sentences and one GGA sentence at the first one's time; the last RMC carries
        ' status V where the first carries A.
        Dim file As String = TempFile("track.nmea", String.Join(vbCrLf, {
            "$GPRMC,123519,A,4807.038,N,01131.000,E,022.4,084.4,230394,003.1,W*6A",
            "$GPGGA,123519,4807.038,N,01131.000,E,1,08,0.9,545.4,M,46.9,M,,*47",
            "$GPRMC,123520,V,4807.040,N,01131.002,E,022.4,084.4,230394,003.1,W*6A"}))

        Using track As RenraRia.GPS.Import.Import = RenraRia.GPS.Import.Import.CreateImport(file)
            ' The test expects a single point from the three sentences.
            Assert.Equal(1, track.Count)
            Dim point As RenraRia.GPS.Record = track.Tracks()(0)
            Assert.Equal(#3/23/1994 12:35:19 PM#, point.Time)
            ' Degrees and minutes: 4807.038 is 48 + 7.038/60 = 48.1173, and 01131.000 is 11 +
            ' 31/60 = 11.516667.
            Assert.Equal(48.1173, point.Latitude, 4)
            Assert.Equal(11.516667, point.Longitude, 5)
            ' The altitude 545.4 comes from the GGA sentence, since RMC carries none.
            Assert.Equal(545.4F, point.Altitude)
        End Using
    End Sub

    ' GPS database (the import dialog's delete of a day): the day that stays keeps its own points.
    <Fact>
    Public Sub GpsDatabaseKeepsTheOtherDayWhenADayIsRemoved()
        ' A file is not made; the call only yields a fresh folder for the GPS database.
        Dim db As String = Path.GetDirectoryName(TempFile("x", Nothing))
        ' Builds a point at ten o'clock on the given day of the month with the given latitude.
        Dim point As Func(Of Integer, Double, RenraRia.GPS.Record) = Function(day, lat) New RenraRia.GPS.Record With {.Time = New Date(2003, 5, day, 10, 0, 0), .Latitude = lat}
        Using base As New RenraRia.GPS.GPSBase(db)
            Assert.True(base.AddTable({point(6, 50.5), point(7, 51.5)}, 0))
        End Using
        Using base As New RenraRia.GPS.GPSBase(db)
            Assert.True(base.LoadTable(2003))
            ' The first entry of the index is expected to be the later of the two days, and
            ' removing it must report 1.
            Assert.Equal(1, base.RemoveBaseIndex(2003, base(0))) ' 7 May, the first day in the data file
        End Using
        Using base As New RenraRia.GPS.GPSBase(db)
            Assert.True(base.LoadTable(2003) AndAlso base.LoadDay(0, 126))
            ' The day that remains must still hold its own point with latitude 50.5, not the
            ' removed day's.
            Assert.Equal(50.5, base.DayRecords(0).Latitude)
        End Using
    End Sub

    <Fact>
    Public Sub AutoLoadReloadsAFileChangedOutside()
        Dim file As String = TempFile("watch.cfg", "[S]" & vbCrLf & "a=1")
        Dim cfg As New INI.FileBase(file)
        Dim loaded As New ManualResetEvent(False)
        AddHandler cfg.AutoLoaded, Sub(s, e) loaded.Set()
        cfg.AutoLoad = True

        IO.File.WriteAllText(file, "[S]" & vbCrLf & "a=changed", Latin1)
        ' The write time is moved one minute ahead so it clearly differs from the time the file
        ' had when it was loaded.
        IO.File.SetLastWriteTime(file, Date.Now.AddMinutes(1))
        ' The AutoLoaded event must come within 10 seconds; the event is set from the handler
        ' added above.
        Assert.True(loaded.WaitOne(10000))
        ' Auto load is switched off before the value is checked, so no further reload runs during
        ' the assertion.
        cfg.AutoLoad = False
        Assert.Equal("changed", cfg.Item("S").KeyExt("a", ""))
    End Sub

    ' Shortcuts (LinkMove.FindRealFile): links that lead round in a cycle, or a link that its target's folder leads back to,
    ' end the search at the target that came round again instead of following it for ever.
    <Fact>
    Public Sub ShortcutsInACycleEndTheSearch()
        Dim start As String = TempFile("a.cfg", Nothing)
        Dim dir As String = Path.GetDirectoryName(start)
        ' The link file names are used as they stand; the targets b.x, c.x and b.x form a cycle,
        ' and the last link leads to d.x.
        For Each link As String() In {({"a*ůɬͪ", "b.x"}), ({"b.*ůɬͪ", "c.x"}), ({"c.*ůɬͪ", "b.x"}), ({"r*ůɬͪ", "d.x"})}
            Using shortcut As New ShellLink With {.Target = Path.Combine(dir, link(1))}
                shortcut.Save(Path.Combine(dir, link(0)))
            End Using
        Next
        ' The search runs on a task with a 10-second wait, so a search that followed the cycle for
        ' ever fails the test instead of hanging it.
        Dim search As Task(Of String) = Task.Run(Function() RenraRia.Link.LinkMove.FindRealFile(start))
        Assert.True(search.Wait(10000))
        Assert.Equal(Path.Combine(dir, "b.x"), search.Result)
        ' Given r.cfg as well, the search is expected to end at d.x.
        search = Task.Run(Function() RenraRia.Link.LinkMove.FindRealFile(start, "r.cfg"))
        Assert.True(search.Wait(10000))
        Assert.Equal(Path.Combine(dir, "d.x"), search.Result)
    End Sub

    ''' <summary>
    ''' Binary: a short (or integer) array written with the default length into a larger binary takes as many elements as it holds.
    ''' </summary>
    <Fact>
    Public Sub ShortArrayWrittenIntoALargerBinaryTakesItsOwnLength()
        ' Ten zero bytes, read and written in the default byte order, which the values below show
        ' to be little-endian.
        Dim data As New Binary(New Byte(9) {}, Nothing, "", BinaryCharSet.Default, -1)
        ' Two shorts at byte 2 take bytes 2 to 5; the UShort at byte 6 takes bytes 6 and 7, so
        ' five shorts from byte 0 read 0, 1, -2, 3, 0.
        Assert.True(data.setShortArray(2, New Short() {1, -2}))
        Assert.True(data.setUShortArray(6, New UShort() {3}))
        Assert.Equal(New Short() {0, 1, -2, 3, 0}, data.getShortArray(0, 5))
        ' One integer at byte 0 takes bytes 0 to 3: its low half 7 replaces the first short and
        ' its high half 0 replaces the 1, giving 7, 0, -2, 3, 0.
        Assert.True(data.setIntegerArray(0, New Integer() {7}))
        Assert.Equal(New Short() {7, 0, -2, 3, 0}, data.getShortArray(0, 5))
        Dim big As New RenraRia.BigBinary(New Byte(9) {})
        Assert.True(big.setShortArray(2, New Short() {1, -2}))
        Assert.True(big.setUShortArray(6, New UShort() {3}))
        Assert.Equal(New Short() {0, 1, -2, 3, 0}, big.getShortArray(0, 5))
        Assert.True(big.setIntegerArray(0, New Integer() {7}))
        Assert.Equal(New Short() {7, 0, -2, 3, 0}, big.getShortArray(0, 5))
    End Sub

    ''' <summary>
    ''' BigBinary: a text inserted at a position or at the cursor stands there, the bytes that stood there follow it.
    ''' </summary>
    <Fact>
    Public Sub TextInsertedIntoABigBinaryIsFollowedByTheBytesThatStoodThere()
        ' Inserting AB at position 2 puts 65 and 66 before the 3 and 4 that stood there.
        Dim big As New RenraRia.BigBinary(New Byte() {1, 2, 3, 4})
        Assert.True(big.insString("AB", 2))
        Assert.Equal(New Byte() {1, 2, 65, 66, 3, 4}, big.getByteArray(0))
        ' Reading five bytes through the cursor is expected to leave it at position 5, where C
        ' (67) goes in ahead of the last byte 4.
        big.getByteArrayByCursor(5)
        Assert.True(big.insStringByCursor("C"))
        Assert.Equal(New Byte() {1, 2, 65, 66, 3, 67, 4}, big.getByteArray(0))
    End Sub

    ' BigBinary in Motorola byte order: numbers are read in that order after a text was inserted too.
    <Fact>
    Public Sub BigBinaryKeepsItsByteOrderOverAnInsert()
        ' MM sets Motorola, big-endian, byte order.
        Dim big As New RenraRia.BigBinary(New Byte() {1, 2}, "MM")
        Assert.True(big.insString("A", 0))
        ' After A is inserted at 0 the bytes are 65, 1, 2, so the UShort at 1 reads 1 then 2 in
        ' big-endian order, 0x0102.
        Assert.Equal(CUShort(&H102), big.getUShort(1))
    End Sub

    ' BigBinary: the cursor set inside the bytes stays there; set past their end it goes to the end.
    <Fact>
    Public Sub CursorOfABigBinaryIsSetWithinItsBytes()
        Dim big As New RenraRia.BigBinary(New Byte() {1, 2, 3})
        ' Cursor 2 points at the third byte, so one byte read there is 3.
        big.Cursor = 2
        Assert.Equal(3, CInt(big.getByteArrayByCursor(1)(0)))
        ' Set past the three bytes, the cursor goes to their end, 3.
        big.Cursor = 9
        Assert.Equal(3, big.Cursor)
    End Sub

    ' BigBinary made from a Binary longer than its 64 KB copy buffer: it holds all the bytes.
    <Fact>
    Public Sub BigBinaryMadeFromALongBinaryHoldsAllItsBytes()
        Dim bytes(99999) As Byte
        ' The last byte is set so that a copy that stopped at the 64 KB buffer size would fail the
        ' comparison.
        bytes(99999) = 7
        Dim big As New RenraRia.BigBinary(New Binary(bytes, Nothing, "", BinaryCharSet.Default, -1))
        Assert.Equal(bytes, big.getByteArray(0))
    End Sub
End Class
