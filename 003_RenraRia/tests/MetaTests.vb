' Jobs of the picture metadata (area 3-PIC, metadata half): IPTC records, XMP packet and ICC profile of a
' picture, the histogram of a picture. Each test makes its own small picture in the temp folder.
Public Class MetaTests

    ''' <summary>
    ''' Makes an 8x4 24-bit picture whose left half is red and right half white, saves it in the
    ''' given format under a fresh temp name, and returns the path; the tests then append a suffix
    ''' to get the destination path, so the source file stays unchanged.
    ''' </summary>
    Private Shared Function NewPicture(Format As System.Drawing.Imaging.ImageFormat, Ext As String) As String
        ' The "N" format gives 32 hex digits with no hyphens, so tests running side by side never
        ' share a file.
        Dim f As String = Path.Combine(Path.GetTempPath(), "metatest_" & Guid.NewGuid().ToString("N") & Ext)
        Using b As New System.Drawing.Bitmap(8, 4, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
            For x As Integer = 0 To 7
                For y As Integer = 0 To 3
                    ' Columns 0-3 are red and columns 4-7 are white, so each colour covers 16 of
                    ' the 32 pixels.
                    b.SetPixel(x, y, If(x < 4, System.Drawing.Color.Red, System.Drawing.Color.White))
                Next
            Next
            b.Save(f, Format)
        End Using
        Return f
    End Function

    ''' <summary>
    ''' The one entry ties code page 65001 to the ISO 2022 escape ESC % G; both IPTC objects in the
    ''' UTF-8 test get this table, so writing and reading map the same sequence to the same code
    ''' page.
    ''' </summary>
    Private Shared ReadOnly UTF8Sequence As EscapeSequence() = {New EscapeSequence("UTF-8", 65001, ChrW(27) & "%G")}

    <Fact>
    Public Sub IptcRecordsOfAJpegAreWrittenAndReadBackWithTheirCharacterSet()
        Dim src As String = NewPicture(System.Drawing.Imaging.ImageFormat.Jpeg, ".jpg"), dst As String = src & ".iptc.jpg"
        Using p As New RenraRia.Picture.Picture(src)
            Dim iptc As New RenraRia.Metadata.IPTC(p.IPTCObject, UTF8Sequence)
            iptc.CodePageNumber = 65001
            iptc.TagAdd(IPTCApplicationTag.Keywords, "Grüße")
            iptc.TagAdd(IPTCApplicationTag.City, "Köln")
            ' The edited records reach the picture by this assignment to IPTCObject; Save on the
            ' next line then writes them to dst.
            p.IPTCObject = iptc.Data
            Assert.True(p.Save(dst))
        End Using
        Using p As New RenraRia.Picture.Picture(dst)
            Dim iptc As New RenraRia.Metadata.IPTC(p.IPTCObject, UTF8Sequence)
            Assert.Equal(65001, iptc.CodePageNumber)
            ' ü and ß are outside ASCII, so they come back intact only if the stored character set
            ' is found again when reading.
            Assert.Equal("Grüße", CType(iptc.Tag(IPTCApplicationTag.Keywords)(0).Value, Binary).getString(0, -1))
            Assert.Equal("Köln", CType(iptc.Tag(IPTCApplicationTag.City)(0).Value, Binary).getString(0, -1))
        End Using
    End Sub

    <Fact>
    Public Sub IptcRecordsAreReadAndWrittenBigEndian()
        ' 2:25 Keywords "hello" as the IIM standard lays it out: 1C, record, dataset, 2-byte length (MSB first), data
        Dim raw As Byte() = {&H1C, 2, 25, 0, 5, AscW("h"c), AscW("e"c), AscW("l"c), AscW("l"c), AscW("o"c)}
        ' Traced: 1C marks a dataset, then record 2, dataset 25, length bytes 0,5 read most
        ' significant first as 5, then the five letters; read least significant first, the length
        ' would be 0x0500 = 1280, far beyond the 10 bytes given.
        Dim iptc As New RenraRia.Metadata.IPTC(New Binary(raw, Nothing, "", BinaryCharSet.Default, -1))
        Assert.Equal("hello", CType(iptc.Tag(IPTCApplicationTag.Keywords)(0).Value, Binary).getString(0, -1))
        ' the record version 2:00 = 4 that Data puts first: length and value most significant byte first
        Assert.Equal(New Byte() {&H1C, 2, 0, 0, 2, 0, 4}, iptc.Data.getByteArray(0, 7))
    End Sub

    <Fact>
    Public Sub IptcSupplementalTypeIsWrittenAsOneOctetAndReadBack()
        ' 3:55 Supplemental Type of the NewsPhoto record: one octet, a binary number (IIM)
        Dim src As String = NewPicture(System.Drawing.Imaging.ImageFormat.Jpeg, ".jpg"), dst As String = src & ".iptc.jpg"
        Using p As New RenraRia.Picture.Picture(src)
            Dim iptc As New RenraRia.Metadata.IPTC(p.IPTCObject)
            iptc.TagAdd(IPTCRecord.NewsPhoto, IPTCNewsPhotoTag.SupplementalType, 2)
            p.IPTCObject = iptc.Data
            Assert.True(p.Save(dst))
        End Using
        Using p As New RenraRia.Picture.Picture(dst)
            Dim tag As IPTCTag = New RenraRia.Metadata.IPTC(p.IPTCObject).Tag(IPTCRecord.NewsPhoto, IPTCNewsPhotoTag.SupplementalType)(0)
            Assert.Equal(1, tag.BinaryValue.Count)
            Assert.Equal(2, CInt(tag.Value))
        End Using
    End Sub

    <Fact>
    Public Sub XmpPacketOfAJpegIsWrittenAndReadBack()
        Dim src As String = NewPicture(System.Drawing.Imaging.ImageFormat.Jpeg, ".jpg"), dst As String = src & ".xmp.jpg"
        Dim doc As New RenraRia.Picture.XMP.Document("<x:xmpmeta xmlns:x=""adobe:ns:meta/""><rdf:RDF xmlns:rdf=""http://www.w3.org/1999/02/22-rdf-syntax-ns#"">" &
            "<rdf:Description rdf:about="""" xmlns:xmp=""http://ns.adobe.com/xap/1.0/"" xmp:Rating=""3"" /></rdf:RDF></x:xmpmeta>")
        ' The flag is set before BuildXMP runs, so it affects the packet written into the JPEG.
        doc.hasXMPHeader = True
        Using p As New RenraRia.Picture.Picture(src)
            ' The packet is placed on the JPEG source object behind the picture, so this cast only
            ' holds because NewPicture made a JPEG.
            CType(p.SourceClass, RenraRia.Picture.JPEG).XMPData = New Binary(doc.BuildXMP(RenraRia.Picture.XMP.Optimize.Default), Nothing, "", BinaryCharSet.Default, -1)
            Assert.True(p.Save(dst))
        End Using
        Using p As New RenraRia.Picture.Picture(dst)
            Assert.True(p.HasXMP)
            Dim read As RenraRia.Picture.XMP.Document = p.XMPDocument
            Dim ns As New System.Xml.XmlNamespaceManager(read.DataBase.NameTable)
            ns.AddNamespace("xmp", "http://ns.adobe.com/xap/1.0/")
            ns.AddNamespace("rdf", "http://www.w3.org/1999/02/22-rdf-syntax-ns#")
            Assert.Equal("3", read.DataBase.SelectSingleNode("//rdf:Description/@xmp:Rating", ns).Value)
        End Using
    End Sub

    <Fact>
    Public Sub XmpConverterFindsThePacketsRdfRootAndItsDefinition()
        ' XMP tab, Import Exif, then save (XMPView.Save): the converter's CreateDefinition looks for the packet's rdf:RDF
        ' (the root that CreateRoot finds or makes) before it looks for the definition
        Dim doc As New RenraRia.Picture.XMP.Document("<x:xmpmeta xmlns:x=""adobe:ns:meta/""><rdf:RDF xmlns:rdf=""http://www.w3.org/1999/02/22-rdf-syntax-ns#"">" &
            "<rdf:Description rdf:about="""" xmlns:dc=""http://purl.org/dc/elements/1.1/""><dc:title><rdf:Alt><rdf:li xml:lang=""x-default"">t</rdf:li></rdf:Alt></dc:title></rdf:Description></rdf:RDF></x:xmpmeta>")
        Dim import As New RenraRia.Picture.XMP.ConvertFromTiff(Nothing, doc.DataBase), found As System.Xml.XmlElement = Nothing
        Dim t As Threading.Tasks.Task = Threading.Tasks.Task.Run(Sub()
                                                                     import.CreateDefinition("xmlns:dc", "http://purl.org/dc/elements/1.1/")
                                                                     ' The second call uses the DefinitionPair overload
                                                                     ' after the two-string one has already run, so it
                                                                     ' must find the existing definition.
                                                                     found = import.CreateDefinition(New RenraRia.Picture.XMP.ConvertFrom.DefinitionPair("xmlns:dc", "http://purl.org/dc/elements/1.1/"))
                                                                 End Sub)
        Assert.True(t.Wait(20000), "CreateDefinition did not end")
        Assert.Same(doc.DataBase.GetElementsByTagName("rdf:Description")(0), found)
        Assert.Equal(1, doc.DataBase.GetElementsByTagName("rdf:Description").Count)
    End Sub

    ''' <summary> A version 2 monitor profile with a white point ('wtpt', XYZ) and a copyright ('cprt', text) tag. </summary>
    Private Shared Function SmallProfile() As Byte()
        Dim b As New List(Of Byte)
        ' ICC stores numbers most significant byte first, so each Integer becomes four big-endian
        ' bytes.
        Dim be32 = Sub(v As Integer) b.AddRange({CByte((v >> 24) And 255), CByte((v >> 16) And 255), CByte((v >> 8) And 255), CByte(v And 255)})
        Dim sig = Sub(s As String) b.AddRange(System.Text.Encoding.ASCII.GetBytes(s))
        ' Bytes 0-23 of the 128-byte header: size 200, CMM, version 2.1.0, device class, colour
        ' space and PCS.
        be32(200) : sig("lcms") : b.AddRange({2, &H10, 0, 0}) : sig("mntr") : sig("RGB ") : sig("XYZ ")
        ' Six two-byte numbers fill the 12-byte date field, ending at byte 36.
        For Each v As Integer In {2024, 1, 2, 3, 4, 5} : b.AddRange({CByte(v >> 8), CByte(v And 255)}) : Next
        sig("acsp") : sig("APPL") : be32(0) : sig("TEST") : sig("ABCD") : be32(0) : be32(0) : be32(0)
        ' The illuminant is three s15Fixed16 numbers: 0xF6D6/65536 = 0.9642, 0x10000 = 1.0,
        ' 0xD32D/65536 = 0.8249; with the creator, the header reaches byte 84.
        be32(&HF6D6) : be32(&H10000) : be32(&HD32D) : sig("TEST")
        ' 44 zero bytes pad the header to 128.
        b.AddRange(New Byte(43) {})
        ' The tag table is a count of 2 and two entries of 12 bytes, ending at 156, where 'wtpt'
        ' starts: 'wtpt' runs 156-175 and 'cprt' starts at 176.
        be32(2) : sig("wtpt") : be32(156) : be32(20) : sig("cprt") : be32(176) : be32(21)
        sig("XYZ ") : be32(0) : be32(&HF6D6) : be32(&H10000) : be32(&HD32D)
        ' 'text' type, 4 reserved bytes, 12 letters and a terminating zero make the 21 bytes
        ' declared, ending at 197.
        sig("text") : be32(0) : sig("No copyright") : b.Add(0)
        ' Three zero bytes bring the total to 200, matching the size in the first field.
        b.AddRange(New Byte(2) {})
        Return b.ToArray()
    End Function

    <Fact>
    Public Sub IccProfileOfAJpegIsReadAndItsTagsListed()
        Dim src As String = NewPicture(System.Drawing.Imaging.ImageFormat.Jpeg, ".jpg"), dst As String = src & ".icc.jpg"
        Using p As New RenraRia.Picture.Picture(src)
            p.ICCObject = New Binary(SmallProfile(), Nothing, "", BinaryCharSet.Default, -1)
            Assert.True(p.Save(dst))
        End Using
        Using p As New RenraRia.Picture.Picture(dst)
            Assert.True(p.HasICC)
            Dim icc As New RenraRia.Picture.ColorProfile.ICC(p.ICCObject)
            Assert.Equal("mntr", icc.Header.ProfileClass.Class)
            Assert.Equal({"wtpt", "cprt"}, icc.Tags.Select(Function(t) t.Name.Name).ToArray())
            ' The first XYZ value of 'wtpt' is 0xF6D6/65536 = 0.96420..., so only its leading
            ' digits are compared.
            Assert.StartsWith("0.9642", CStr(icc.Tags(0).Value(0).Value))
            Assert.Equal("No copyright", CStr(icc.Tags(1).Value(0).Value))
        End Using
    End Sub

    <Fact>
    Public Sub HistogramOfAnIndexedPictureCountsItsColours()
        ' Indexed and 16-bit pictures are measured in the program's own code; 24/32-bit ones go to the native ValteVel library.
        Using bm As New System.Drawing.Bitmap(8, 4, System.Drawing.Imaging.PixelFormat.Format8bppIndexed)
            Dim pal As System.Drawing.Imaging.ColorPalette = bm.Palette
            pal.Entries(0) = System.Drawing.Color.Red : pal.Entries(1) = System.Drawing.Color.White
            bm.Palette = pal
            Dim d As System.Drawing.Imaging.BitmapData = bm.LockBits(New System.Drawing.Rectangle(0, 0, 8, 4), System.Drawing.Imaging.ImageLockMode.WriteOnly, bm.PixelFormat)
            For y As Integer = 0 To 3
                ' Each row starts at Scan0 plus y times Stride, which can be wider than the 8
                ' pixel bytes; index 0 (red) fills columns 0-3 and index 1 (white) fills columns
                ' 4-7.
                System.Runtime.InteropServices.Marshal.Copy(New Byte() {0, 0, 0, 0, 1, 1, 1, 1}, 0, d.Scan0 + y * d.Stride, 8)
            Next
            bm.UnlockBits(d)
            Dim h As New RenraRia.Picture.Histogram
            Assert.True(h.MeasureBitmap(bm))
            ' Red and white both have red 255, so all 32 pixels land in bin 255, while green
            ' splits 16 at 0 (red) and 16 at 255 (white).
            Assert.Equal(32, h.Red(255))
            Assert.Equal(16, h.Green(0))
            Assert.Equal(16, h.Green(255))
        End Using
    End Sub

    ' A private function of the BASIC evaluator (BASICResult's Token) on a picture whose maker notes hold the one tag given.
    Private Shared Function CallBasic(Func As String, Tag As Integer, Value As Object, Type As RenraRia.Picture.TIFF_IFDType, ParamArray Args As Object()) As Object
        ' Builds a little-endian ("II") TIFF in memory: page 0 points to an Exif IFD, whose
        ' MakerNote entry wraps the maker IFD that receives the single test tag.
        Dim tiff As New RenraRia.Picture.Tiff("II"), exif As New RenraRia.Picture.IFD(tiff, tiff), maker As New RenraRia.Picture.IFD(tiff, tiff)
        tiff.Page(0).TagAdd(RenraRia.Picture.ExifTag.ExifIFDPointer, exif)
        exif.TagAdd(RenraRia.Picture.ExifTag.MakerNote, New RenraRia.Picture.MakerNotes(tiff, exif, Nothing, Nothing, maker, "", RenraRia.Picture.MakerNoteManufaktor.None))
        maker.TagAdd(CType(Tag, RenraRia.Picture.ExifTag), Value, Type)
        Dim tags As New ExifTranslateTags(Nothing), flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        ' The private field is set by reflection so the translator reads this in-memory TIFF
        ' without any file.
        GetType(ExifTranslateTags).GetField("mv_oExif", flags).SetValue(tags, tiff)
        Dim token As Type = GetType(BASICResult).GetNestedType("Token", Reflection.BindingFlags.NonPublic)
        Try
            ' Token is not public, so it is created with Activator around a new BASICResult, and
            ' the named non-public instance method is invoked with Args.
            Return token.GetMethod(Func, flags).Invoke(Activator.CreateInstance(token, New BASICResult("", tags, Nothing, Nothing)), Args)
        Catch ex As Reflection.TargetInvocationException
            ' Reflection wraps the method's exception, and returning the inner message lets a
            ' failure show up as the assertion's actual value.
            Return ex.InnerException.Message
        End Try
    End Function

    <Fact>
    Public Sub BasicMakerNoteFunctionsReadTheirTags()
        ' preview: 2 entries (id 7 -> offset 8), its 4 bytes at offset 8
        Assert.Equal("JPEG", CallBasic("MakerNotePreview", 1, New Byte() {2, 0, 0, 0, 7, 0, 8, 0, 74, 80, 69, 71}, RenraRia.Picture.TIFF_IFDType.UNDEFINED, CUShort(1), 7, 4))
        ' pairs of a tag taken as it stands (empty type): values 0-1 with 2-3
        Assert.Equal("1/3,2/4", CallBasic("JoinMakerNotePairs", 1, New UShort() {1, 2, 3, 4}, RenraRia.Picture.TIFF_IFDType.SHORT, 1, "", 0, 2, 2, "/", ","))
        ' The same pairing works on a text tag character by character: a with c, b with d.
        Assert.Equal("a/c,b/d", CallBasic("JoinMakerNotePairs", 1, "abcd", RenraRia.Picture.TIFF_IFDType.ASCIIZ, 1, "", 0, 2, 2, "/", ","))
        ' one AF area 30x20 (widths, then heights, x, y; then the selected area), picture and AF frame 100x80
        Assert.EndsWith("_(3020)", CStr(CallBasic("GetAFAreas", 1, New Short() {0, 0, 1, 1, 100, 80, 100, 80, 30, 20, 10, 5, 1}, RenraRia.Picture.TIFF_IFDType.SSHORT, 1, "")))
    End Sub

End Class
