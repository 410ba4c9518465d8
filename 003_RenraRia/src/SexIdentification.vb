''' <summary>
''' Classifies a first name as male, female or unknown by matching its trailing characters against
''' fixed tables of decoded endings. SexByFirstName lowercases the name, then walks every suffix
''' length from the full name down to one character, counting hits in the female tables (lengths 1
''' to 6), the male tables (lengths 2 and 3) and the K tables (lengths 4 to 6). Male and K hits are
''' subtracted from the female count; a positive remainder means Female, anything else Male. A
''' separate whole-name lookup overrides the scores and yields Unknown. The tables are Static
''' locals, so they are built on the first call and reused by later calls.
''' </summary>
Public Class SexIdentification
    ''' <summary>
    ''' The underlying values are fixed at 0, 1 and 2, so a default-initialised Identifer is
    ''' Unknown, and any stored integers must keep these numbers.
    ''' </summary>
    Public Enum Identifer
        Unknown = 0
        Male = 1
        Female = 2
    End Enum

    ''' <summary>
    ''' Returns exactly one of the three values. Each table check is an exact string match on a
    ''' suffix, so the lowercasing below must happen before any lookup. A Nothing argument throws
    ''' NullReferenceException at ToLower. An empty string runs no loop passes and leaves every
    ''' score at zero, so it gives Male unless the whole-name lookup matches.
    ''' </summary>
    Public Shared Function SexByFirstName(FirstName As String) As Identifer
        ' These count table hits per group. Each suffix length is tested once, so before the
        ' subtraction scoreM is at most 2, scoreK at most 3 and scoreF at most 6.
        Dim scoreF As Integer, scoreM As Integer, scoreK As Integer
        Dim index As Integer
        ' k holds the suffix currently being looked up, and every loop pass overwrites it before
        ' use.
        Dim k As String
        ' A 0/1 flag from the whole-name lookup that takes precedence over all scores.
        Dim unknown As Integer

        'Female endings
        Static endF1 As String() = New String() {StringCodec.Decode("`"), StringCodec.Decode("d"), StringCodec.Decode("h"), StringCodec.Decode("o"), StringCodec.Decode("t"), StringCodec.Decode("x")}
        ' Each endFn table is only consulted for suffixes of exactly n characters, so an entry of
        ' any other length can never match.
        Static endF2 As String() = New String() {StringCodec.Decode("cũ"), StringCodec.Decode("cŭ"), StringCodec.Decode("`Ų"), StringCodec.Decode("fŭ"), StringCodec.Decode("gŭ"), StringCodec.Decode("gŵ"), StringCodec.Decode("kť"), StringCodec.Decode("kŭ"), StringCodec.Decode("kŵ"), StringCodec.Decode("nŭ"), StringCodec.Decode("vũ"), StringCodec.Decode("wť"), StringCodec.Decode("wŪ")}
        ' Static locals in a Shared method are initialised once and shared by all calls, so
        ' changing one of these arrays would affect every later call.
        Static endF3 As String() = New String() {StringCodec.Decode("bŰɸ"), StringCodec.Decode("bŷɵ"), StringCodec.Decode("gŧɲ"), StringCodec.Decode("gŰɠ"), StringCodec.Decode("fŧɯ"), StringCodec.Decode("fūɦ"), StringCodec.Decode("fŶɵ"), StringCodec.Decode("eŧɳ"), StringCodec.Decode("dŭɵ"), StringCodec.Decode("jŧɲ"), StringCodec.Decode("jũɨ"), StringCodec.Decode("jŮɥ"), StringCodec.Decode("jŬɥ"), StringCodec.Decode("jŶɵ"), StringCodec.Decode("iţɬ"), StringCodec.Decode("iŭɸ"), StringCodec.Decode("hūɬ"), StringCodec.Decode("oţɳ"), StringCodec.Decode("oŧɯ"), StringCodec.Decode("oūɲ"), StringCodec.Decode("nŧɯ"), StringCodec.Decode("nŭɳ"), StringCodec.Decode("mūɠ"), StringCodec.Decode("lţɯ"), StringCodec.Decode("qŧɯ"), StringCodec.Decode("qŧɲ"), StringCodec.Decode("qūɹ"), StringCodec.Decode("pţɯ"), StringCodec.Decode("pūɠ"), StringCodec.Decode("pūɲ"), StringCodec.Decode("wţɲ"), StringCodec.Decode("vŦɸ"), StringCodec.Decode("vŰɦ"), StringCodec.Decode("uūɦ"), StringCodec.Decode("zŴɤ")}
        Static endF4 As String() = New String() {StringCodec.Decode("eūɧͭ"), StringCodec.Decode("eŭɬ͠"), StringCodec.Decode("eűɦͨ"), StringCodec.Decode("eŷɫͤ"), StringCodec.Decode("fŬɰͦ"), StringCodec.Decode("gŬɮͤ"), StringCodec.Decode(""), StringCodec.Decode("cŢɰͥ"), StringCodec.Decode("cŢɰ͵"), StringCodec.Decode("cŭɧͲ"), StringCodec.Decode("cŶɬͥ"), StringCodec.Decode("mŦɦͤ"), StringCodec.Decode(""), StringCodec.Decode("mŭɧͲ"), StringCodec.Decode("műɫͲ"), StringCodec.Decode("mŰɭͯ"), StringCodec.Decode("mŰɶͭ"), StringCodec.Decode("hŧɫͤ"), StringCodec.Decode("hŪɮͮ"), StringCodec.Decode("hŬɬͨ"), StringCodec.Decode("hŬɶ͵"), StringCodec.Decode("hźɬͯ"), StringCodec.Decode("išɧͳ"), StringCodec.Decode("iŪɬ͠"), StringCodec.Decode("iŬɬͨ"), StringCodec.Decode("jŨɧͯ"), StringCodec.Decode(""), StringCodec.Decode("vŪɣͬ"), StringCodec.Decode("vŪɧͯ"), StringCodec.Decode("vŪɧ͵"), StringCodec.Decode("vŪɮͭ"), StringCodec.Decode("wŢɬͯ"), StringCodec.Decode("wŦɤ͠"), StringCodec.Decode("wŮɫͯ"), StringCodec.Decode("wŷɧͳ"), StringCodec.Decode("qŰɶͤ"), StringCodec.Decode("rŪɧͯ")}
        Static endF5 As String() = New String() {StringCodec.Decode("dŧɫͧѭ"), StringCodec.Decode("dţɮͣѳ"), StringCodec.Decode(""), StringCodec.Decode("fťɭͦѸ"), StringCodec.Decode("aūɱͫѲ"), StringCodec.Decode("`ŧɫͧѯ"), StringCodec.Decode("`ŠɴͫѦ"), StringCodec.Decode(""), StringCodec.Decode("lŶɦͬѤ"), StringCodec.Decode("hťɭͦѸ"), StringCodec.Decode("kŧɫͧѯ"), StringCodec.Decode("uťɱͫѲ"), StringCodec.Decode("wťɶͩѤ"), StringCodec.Decode("vťɡͧѭ"), StringCodec.Decode("vťɭͦѸ"), StringCodec.Decode("vŭɯͨѠ"), StringCodec.Decode("vŰɫͧѳ"), StringCodec.Decode("qŶɶͦѨ"), StringCodec.Decode("pŶɪͧѭ"), StringCodec.Decode("sšɯͫѯ"), StringCodec.Decode("sŶɬͬѨ"), StringCodec.Decode("|Ŧɪͮѭ")}
        Static endF6 As String() = New String() {StringCodec.Decode(""), StringCodec.Decode(""), StringCodec.Decode("")}

        'Male endings
        Static endM2 As String() = New String() {StringCodec.Decode("cŨ"), StringCodec.Decode("ců"), StringCodec.Decode("cŸ"), StringCodec.Decode("fŸ"), StringCodec.Decode("gů"), StringCodec.Decode("gŸ"), StringCodec.Decode("dŠ"), StringCodec.Decode("eŨ"), StringCodec.Decode("jů"), StringCodec.Decode("kŸ"), StringCodec.Decode("iŨ"), StringCodec.Decode("lů"), StringCodec.Decode("mŸ"), StringCodec.Decode("rŤ"), StringCodec.Decode("pŨ"), StringCodec.Decode("pŸ"), StringCodec.Decode("wŠ"), StringCodec.Decode("wŸ"), StringCodec.Decode("tŤ"), StringCodec.Decode("uŤ"), StringCodec.Decode("xŸ")}
        ' Only consulted for three-character suffixes, and endM2 only for two-character ones.
        Static endM3 As String() = New String() {StringCodec.Decode("bŧɭ"), StringCodec.Decode("bŮɨ"), StringCodec.Decode("būɥ"), StringCodec.Decode("būɯ"), StringCodec.Decode("bŰɤ"), StringCodec.Decode("aţɭ"), StringCodec.Decode("aŠɸ"), StringCodec.Decode("aūɯ"), StringCodec.Decode("`ţɭ"), StringCodec.Decode("`ŧɭ"), StringCodec.Decode("`ūɭ"), StringCodec.Decode("`ūɯ"), StringCodec.Decode("gūɤ"), StringCodec.Decode("gŭɯ"), StringCodec.Decode("gŰɤ"), StringCodec.Decode("fŦɤ"), StringCodec.Decode("fŦɨ"), StringCodec.Decode("fūɭ"), StringCodec.Decode("fūɵ"), StringCodec.Decode("fůɸ"), StringCodec.Decode("fŭɯ"), StringCodec.Decode("bťɧͳ"), StringCodec.Decode("dŭɯ"), StringCodec.Decode("dŷɯ"), StringCodec.Decode("kţɭ"), StringCodec.Decode("kŧɭ"), StringCodec.Decode("kūɭ"), StringCodec.Decode("kũɠ"), StringCodec.Decode("jŧɭ"), StringCodec.Decode("jŧɵ"), StringCodec.Decode("jŮɭ"), StringCodec.Decode("jŬɨ"), StringCodec.Decode("hūɤ"), StringCodec.Decode("oťɤ"), StringCodec.Decode("oŭɯ"), StringCodec.Decode("oŶɤ"), StringCodec.Decode("oŨɠ"), StringCodec.Decode("nţɭ"), StringCodec.Decode("nŧɵ"), StringCodec.Decode("nūɠ"), StringCodec.Decode("nūɭ"), StringCodec.Decode("nūɯ"), StringCodec.Decode("nŭɯ"), StringCodec.Decode("nŰɤ"), StringCodec.Decode("nŷɥ"), StringCodec.Decode("nŷɪ"), StringCodec.Decode("mūɥ"), StringCodec.Decode("műɨ"), StringCodec.Decode("lţɩ"), StringCodec.Decode("lŠɨ"), StringCodec.Decode("lŧɭ"), StringCodec.Decode("õŰɯ"), StringCodec.Decode("lŮɤ"), StringCodec.Decode("lŬɨ"), StringCodec.Decode("lŮɸ"), StringCodec.Decode("sŪɤ"), StringCodec.Decode("sūɵ"), StringCodec.Decode("qšɸ"), StringCodec.Decode("qŦɨ"), StringCodec.Decode("qŧɭ"), StringCodec.Decode("qťɤ"), StringCodec.Decode("qũɠ"), StringCodec.Decode("qŭɯ"), StringCodec.Decode("qŬɤ"), StringCodec.Decode("qŰɤ"), StringCodec.Decode("qŶɨ"), StringCodec.Decode("pūɭ"), StringCodec.Decode("pŭɯ"), StringCodec.Decode("pűɤ"), StringCodec.Decode("pŶɤ"), StringCodec.Decode("wūɤ"), StringCodec.Decode("wŭɯ"), StringCodec.Decode("všɤ"), StringCodec.Decode("vŦɨ"), StringCodec.Decode("vŧɭ"), StringCodec.Decode("vŮɨ"), StringCodec.Decode("vũɤ"), StringCodec.Decode("uŧɭ"), StringCodec.Decode("uūɥ"), StringCodec.Decode("uūɯ"), StringCodec.Decode("tŧɭ"), StringCodec.Decode("tūɯ"), StringCodec.Decode("{ŧɨ"), StringCodec.Decode("{ŧɭ")}
        ' The K tables are scored apart from the male tables, but their hits are subtracted from
        ' the female score in the same way. A hit in either group therefore has the same effect on
        ' the result.
        Static endK4 As String() = New String() {StringCodec.Decode("ešɧͭ"), StringCodec.Decode("eŨɫͬ"), StringCodec.Decode(""), StringCodec.Decode("eŷɶͨ"), StringCodec.Decode("fŦɮ͠"), StringCodec.Decode("`Ūɦͨ"), StringCodec.Decode("`űɧͲ"), StringCodec.Decode("aŪɶͩ"), StringCodec.Decode("aůɫͯ"), StringCodec.Decode("aűɫͯ"), StringCodec.Decode(""), StringCodec.Decode("bťɧͳ"), StringCodec.Decode("bűɫͥ"), StringCodec.Decode(""), StringCodec.Decode("cŦɬͤ"), StringCodec.Decode("cůɧͯ"), StringCodec.Decode("lŢɬͤ"), StringCodec.Decode("lŦɫͯ"), StringCodec.Decode("mŧɧͭ"), StringCodec.Decode("mŦɶͤ"), StringCodec.Decode("műɫͯ"), StringCodec.Decode("nŬɬ͠"), StringCodec.Decode("oŪɬͥ"), StringCodec.Decode("oŪɶ͠"), StringCodec.Decode("oŬɮ͠"), StringCodec.Decode("hŪɭͯ"), StringCodec.Decode("hŦɴͨ"), StringCodec.Decode("iŪɩͤ"), StringCodec.Decode("iŶɶͩ"), StringCodec.Decode("jŢɷͥ"), StringCodec.Decode("jŦɶͩ"), StringCodec.Decode("jŭɫͤ"), StringCodec.Decode("jŷɫͯ"), StringCodec.Decode("jŶɶͩ"), StringCodec.Decode("kůɮͨ"), StringCodec.Decode(""), StringCodec.Decode("òŭɩͤ"), StringCodec.Decode("òűɧͯ"), StringCodec.Decode("tŦɶͤ"), StringCodec.Decode("vŦɬͤ"), StringCodec.Decode("vŪɧͲ"), StringCodec.Decode("vůɫͯ"), StringCodec.Decode("vŬɯͤ"), StringCodec.Decode("vűɧͯ"), StringCodec.Decode("vŷɫͯ"), StringCodec.Decode("wŰɣͯ"), StringCodec.Decode("wŷɣͲ"), StringCodec.Decode("pŦɮͭ"), StringCodec.Decode("pŪɮ͠"), StringCodec.Decode(""), StringCodec.Decode("pŬɰͤ"), StringCodec.Decode("qŦɮͤ"), StringCodec.Decode("qŠɡ͠")}
        Static endK5 As String() = New String() {StringCodec.Decode("dŷɷͧѭ"), StringCodec.Decode("gšɭͬѸ"), StringCodec.Decode("gŭɯͮѸ"), StringCodec.Decode("gŭɯͮѨ"), StringCodec.Decode(""), StringCodec.Decode("`Ũɪ͡Ѥ"), StringCodec.Decode("lťɭͬѨ"), StringCodec.Decode("iťɶͦѤ"), StringCodec.Decode("aťɭͬѸ"), StringCodec.Decode("aūɯͫѯ"), StringCodec.Decode("jŶɮͧѯ"), StringCodec.Decode("wūɭͬѸ"), StringCodec.Decode("vťɭͦѸ"), StringCodec.Decode("pŶɪ͡Ѥ"), StringCodec.Decode("pŷɷͧѭ"), StringCodec.Decode("pŷɷͫѯ"), StringCodec.Decode("rŭɯͮѨ"), StringCodec.Decode("rŭɯͮѸ")}
        Static endK6 As String() = New String() {StringCodec.Decode(""), StringCodec.Decode(""), StringCodec.Decode(""), StringCodec.Decode("")}

        'Names that can be either
        Static firstNameEndWithComparision As String() = New String() {StringCodec.Decode(""), StringCodec.Decode(""), StringCodec.Decode(""), StringCodec.Decode(""), StringCodec.Decode("fťɱͭѭ"), StringCodec.Decode("fŬɱͫѲ"), StringCodec.Decode("fūɭͬѸ"), StringCodec.Decode(""), StringCodec.Decode("aŪɩͤ"), StringCodec.Decode("cūɯͩѤ"), StringCodec.Decode(""), StringCodec.Decode(""), StringCodec.Decode(""), StringCodec.Decode(""), StringCodec.Decode("nŦɣͯ"), StringCodec.Decode("hţɸ"), StringCodec.Decode(""), StringCodec.Decode("hūɬ"), StringCodec.Decode(""), StringCodec.Decode("hťɱͫѲ"), StringCodec.Decode(""), StringCodec.Decode(""), StringCodec.Decode(""), StringCodec.Decode(""), StringCodec.Decode("pŬɬͨ"), StringCodec.Decode("")}

        k = StringCodec.Decode("")
        ' Array.IndexOf compares strings with Equals, which is case-sensitive. Lowercasing lets
        ' differently capitalised input match the same entries. ToLower follows the current
        ' culture.
        FirstName = FirstName.ToLower()

        'Check end for male
        For i As Integer = FirstName.Length To 1 Step -1
            ' With i running from Length down to 1, Substring(Length - i, i) is the last i
            ' characters. For example, in a 7-letter name, i = 4 takes zero-based characters 3 to
            ' 6. Only i values 4, 5 and 6 reach a Case, so names shorter than four characters
            ' never add to scoreK.
            k = FirstName.Substring(FirstName.Length - i, i)
            Select Case i
                Case 4
                    index = Array.IndexOf(endK4, k)
                    ' CInt(True) is -1 in Visual Basic, and -1 And 1 is 1, while CInt(False) And 1
                    ' is 0. Each found suffix therefore adds exactly one.
                    scoreK += CInt(index > -1) And 1
                Case 5
                    index = Array.IndexOf(endK5, k)
                    scoreK += CInt(index > -1) And 1
                Case 6
                    index = Array.IndexOf(endK6, k)
                    scoreK += CInt(index > -1) And 1
            End Select
        Next

        ' The same suffix walk for the male tables, which only consult lengths 2 and 3. A
        ' one-character name therefore never scores a male hit.
        For j As Integer = FirstName.Length To 1 Step -1
            k = FirstName.Substring(FirstName.Length - j, j)
            Select Case j
                Case 2
                    index = Array.IndexOf(endM2, k)
                    scoreM += CInt(index > -1) And 1
                Case 3
                    index = Array.IndexOf(endM3, k)
                    scoreM += CInt(index > -1) And 1
            End Select
        Next

        'Check end for female
        For n As Integer = FirstName.Length To 1 Step -1
            ' Female suffix lengths run from 1 to 6, so the last letter of any non-empty name is
            ' checked against endF1.
            k = FirstName.Substring(FirstName.Length - n, n)
            Select Case n
                Case 1
                    index = Array.IndexOf(endF1, k)
                    scoreF += CInt(index > -1) And 1
                Case 2
                    index = Array.IndexOf(endF2, k)
                    scoreF += CInt(index > -1) And 1
                Case 3
                    index = Array.IndexOf(endF3, k)
                    scoreF += CInt(index > -1) And 1
                Case 4
                    index = Array.IndexOf(endF4, k)
                    scoreF += CInt(index > -1) And 1
                Case 5
                    index = Array.IndexOf(endF5, k)
                    scoreF += CInt(index > -1) And 1
                Case 6
                    index = Array.IndexOf(endF6, k)
                    scoreF += CInt(index > -1) And 1
            End Select
        Next

        ' This is the net score. For example, female hits at lengths 1 and 3 (scoreF = 2) plus a
        ' male hit at length 2 (scoreM = 1, scoreK = 0) leave scoreF = 1, which gives Female. One
        ' female hit against one male hit leaves 0, which falls to Male.
        scoreF = scoreF - scoreM - scoreK

        ' This lookup compares the whole lowercased name, not a suffix, against the table of names
        ' marked as either.
        index = Array.IndexOf(firstNameEndWithComparision, FirstName)
        ' The same CInt ... And 1 conversion turns the comparison into the 0/1 flag.
        unknown = CInt(index > 0) And 1

        ' IIf evaluates both branches and returns Object, so the inner IIf is always computed, and
        ' CType converts the boxed enum back to Identifer. When unknown = 1 the result is Unknown
        ' regardless of scores; otherwise only a strictly positive net score gives Female.
        Return CType(IIf(unknown = 1, Identifer.Unknown, IIf(scoreF > 0, Identifer.Female, Identifer.Male)), Identifer)
    End Function
End Class
