' Reads and writes INI content with optional built-in byte scrambling, and gates file and save
' operations behind an access key. The four constructors that take a Key check it through sx,
' which sets the instance flag _Run. FileName, Save, SaveAs, SaveToMemory and the byte overload of
' LoadFromMemory consult that flag before delegating to FileBase. Encoded content starts with a
' three-character header (#1#, #2# or #3#) that selects one of three schemes, each XOR-ing with a
' table derived from mv_bCodeKey via XDecode. Content without such a header is read as plain code
' page 1252 text. The key bytes are read on every Encode or Decode call, so setting CodeStr or
' Code affects only later calls.
Imports System.Text

Imports System.IO

Namespace INI
    ''' <summary>
    ''' Standard-Klasse für das Arbeiten mit ini-Files
    ''' </summary>
    ''' <remarks>Hiermit ist das Arbeiten mit Ini-Files, wie WinApi-Funktion this Behandeln möglich, nur leistungsfähiger und einfacher. Mit eingebautem Verschlüsselungsverfahren.</remarks>
    <System.Diagnostics.DebuggerDisplay("INI.File({mv_sFile}): Count = {Count}")>
    Public NotInheritable Class File
        Inherits INI.FileBase

        ' Platzhalter: eigenen Code-Schlüssel (60 Byte) eintragen
        Private mv_bCodeKey() As Byte = New Byte(59) {}
#Region " DES-Mist "
        ''' <summary>
        ''' Code1 and Code2 are the two substitution tables XCode maps between, in that direction,
        ''' wherever the decoded Test text is needed.
        ''' </summary>
        Shared Code1 As String = "â§Ë##ä­¨Ñóë¯ë¦ĶáýÿÊòäÜâÔíäË¹ĩÉ®â"

        Shared Code2 As String = "ٿ؛؞ࡻࡰ࡯ࠪࠨࠫࠬࡣࡩࢶࡳࢪࡿࡴӡӪӨӪӦӢӦЯНКЫТҴӭҢҳҵҵӬөҬҮҪӨҥҬҗҊѿӀӨѾѿٲ"

        ''' <summary>
        ''' Run through XCode from Code1 to Code2 and split on '!', this yields the three parts that
        ''' sx compares against and _InternLoad passes on.
        ''' </summary>
        Shared Test As String = "ȁǃŲĹ ùó Ărĭĵœııİˣŵİįefhĵİİĵ šîåå±®®êÊÊ ƼŲEĴEŷĿEPQĴEÉÉ!Ãžžûéò  WŽŽĒŇÿùńEĽŒ"

        ' Kennungen der Codierungen (je 3 Zeichen)
        Private Const C_HEAD_CODE1 As String = "#1#"
        ''' <summary>
        ''' Decode matches these against the first three bytes read as code page 1252, and Encode
        ''' writes them as the first three output bytes, so each must stay exactly three single-byte
        ''' characters.
        ''' </summary>
        Private Const C_HEAD_CODE2 As String = "#2#"
        Private Const C_HEAD_CODE3 As String = "#3#"

#End Region

        ''' <summary>
        ''' Set only by a successful sx; while False, FileName assignment, Save, SaveAs,
        ''' SaveToMemory and LoadFromMemory(Byte()) do nothing or return False or an empty string.
        ''' </summary>
        Private _Run As Boolean = False

#Region " Konstruktor "

        ''' <summary>
        ''' Besonderer Konstruktor
        ''' </summary>
        ''' <param name="Key">Eine Zugangsberechtigung</param>
        Public Sub New(ByVal Key As INI.Key)
            MyBase.New()

            ' sx runs after MyBase.New and the field initializers, so it sets _Run before any
            ' gated member is reached.
            If sx(Key) = False Then
                Throw New INISecurityException()
            End If

            [Error] = New ErrorContainer

            ' A file-less instance starts with one new Section typed with mv_lType, held both as
            ' _ActiveSection and in _aSections.
            _ActiveSection = New Section([Error], Me)
            _ActiveSection.INIType = mv_lType
            _aSections.Add(_ActiveSection)
        End Sub

        ''' <summary>
        ''' Besonderer Konstruktor
        ''' </summary>
        ''' <param name="ErrCon">Ein Error-Container</param>
        ''' <param name="Key">Eine Zugangsberechtigung</param>
        Public Sub New(ByVal ErrCon As ErrorContainer, ByVal Key As INI.Key)
            MyBase.New()

            If sx(Key) = False Then
                Throw New INISecurityException()
            End If

            ' A Nothing container is replaced by a fresh one, so [Error] is never left Nothing.
            If ErrCon Is Nothing Then
                [Error] = New ErrorContainer
            Else
                [Error] = ErrCon
            End If

            _ActiveSection = New Section([Error], Me)
            _ActiveSection.INIType = mv_lType
            _aSections.Add(_ActiveSection)
        End Sub

        ''' <summary>
        ''' Besonderer Konstruktor
        ''' </summary>
        ''' <param name="FileName">Bestimmt die zu verwendete Datei</param>
        ''' <param name="Key">Eine Zugangsberechtigung</param>
        Public Sub New(ByVal FileName As String, ByVal Key As INI.Key)
            MyBase.New()

            If sx(Key) = False Then
                Throw New INISecurityException()
            End If

            [Error] = New ErrorContainer

            ' Goes through the overridden FileName setter, which forwards to FileBase only because
            ' sx has just set _Run.
            Me.FileName = FileName
        End Sub

        ''' <summary>
        ''' Besonderer Konstruktor
        ''' </summary>
        ''' <param name="FileName">Bestimmt die zu verwendete Datei</param>
        ''' <param name="ErrCon">Ein Error-Container</param>
        ''' <param name="Key">Eine Zugangsberechtigung</param>
        Public Sub New(ByVal FileName As String, ByVal ErrCon As ErrorContainer, ByVal Key As INI.Key)
            MyBase.New()

            If sx(Key) = False Then
                Throw New INISecurityException()
            End If

            If ErrCon Is Nothing Then
                [Error] = New ErrorContainer
            Else
                [Error] = ErrCon
            End If

            Me.FileName = FileName
        End Sub

        ''' <summary>
        ''' Besonderer Konstruktor
        ''' </summary>
        ''' <param name="st">Bestimmt die zu verwendete Datei</param>
        ''' <param name="Key">Eine Zugangsberechtigung</param>
        Public Sub New(ByVal st As IO.Stream, ByVal Key As INI.Key)
            MyBase.New()

            ' The buffer is sized from st.Length, so the stream must report its length; an empty
            ' stream gives an empty array, which Decode turns into Chr(0).
            Dim bContent(CInt(st.Length - 1L)) As Byte
            Dim Length As Integer = Math.Min(CInt(st.Length), 4096), Read As Integer
            Dim ReadBytes As Integer = 0

            Do
                Read = st.Read(bContent, ReadBytes, Length)
                ' Read returns 0 at the end of the stream; any bytes not reached by then stay zero
                ' in bContent.
                If Read = 0 Then Exit Do
                ReadBytes += Read
                If ReadBytes >= bContent.Length Then Exit Do
                ' Shrinks the last request so it never runs past the array end; for example, a
                ' 10000-byte stream is read as 4096, 4096, then 1808.
                If ReadBytes + Length >= bContent.Length Then Length = bContent.Length - ReadBytes
            Loop

            ' Decode returns a String, so the String overload of LoadFromMemory runs, and it does
            ' not check _Run. No Key is checked here, so _Run stays False and the gated members on
            ' this instance return False or empty.
            LoadFromMemory(Decode(bContent))

            _LoadSuccess = True
        End Sub

        ''' <summary>
        ''' Besonderer Konstruktor
        ''' </summary>
        ''' <param name="st">Bestimmt die zu verwendete Datei</param>
        ''' <param name="iSize">Bestimmt die Größe der Datei</param>
        ''' <param name="Key">Eine Zugangsberechtigung</param>
        Public Sub New(ByVal st As IO.Stream, ByVal iSize As Integer, ByVal Key As INI.Key)
            MyBase.New()

            ' Reads like the constructor above but relies on iSize instead of st.Length; if the
            ' stream holds fewer bytes, the tail stays zero.
            Dim bContent(iSize - 1) As Byte
            Dim Length As Integer = Math.Min(iSize, 4096), Read As Integer
            Dim ReadBytes As Integer = 0

            Do
                Read = st.Read(bContent, ReadBytes, Length)
                If Read = 0 Then Exit Do
                ReadBytes += Read
                If ReadBytes >= bContent.Length Then Exit Do
                If ReadBytes + Length >= bContent.Length Then Length = bContent.Length - ReadBytes
            Loop

            LoadFromMemory(Decode(bContent))

            _LoadSuccess = True
        End Sub

#End Region

#Region " Konstante und globale Funktionen "

        ''' <summary>
        ''' Codiert/Decodiert einen String über zwei Zeichentabellen
        ''' </summary>
        ''' <remarks >Wird nur intern verwendet.</remarks>
        Public Shared Function XCode(ByVal Text As String, ByVal KEY1 As String, ByVal KEY2 As String) As String
            Dim sbCode As New StringBuilder(Text.Length), xPos As Integer
            For n As Integer = 0 To Text.Length - 1
                ' Substitutes character by character: one found at index k in KEY1 becomes
                ' KEY2(k), and one absent from KEY1 passes through unchanged. KEY2 must be long
                ' enough for every index found.
                xPos = KEY1.IndexOf(Text(n))
                If xPos >= 0 Then
                    sbCode.Append(KEY2(xPos))
                Else
                    sbCode.Append(Text(n))
                End If
            Next n
            Return sbCode.ToString
        End Function

#End Region

#Region " Private Functions "

        Private Function sx(ByVal aKey As INI.Key) As Boolean
            ' Parts 0, 1 and 2 of the decoded Test text must equal the key's Name, Value and
            ' Comment respectively.
            Dim s As String = XCode(Test, Code1, Code2), aTests() As String = s.Split("!"c)
            If aKey.Name = aTests(0) Then
                If aKey.Value = aTests(1) Then
                    If aKey.Comment = aTests(2) Then
                        ' This is the only place _Run is set, so a failed check leaves the
                        ' instance gated.
                        _Run = True
                        Return True
                    End If
                End If
            End If
            Return False
        End Function

#End Region

#Region " Überschriebene Funktionen "

        ''' <summary>
        ''' Zeigt die Kopfdaten der Komponente an.
        ''' </summary>
        Public Overrides Sub About()
            MessageBox.Show(_Resources(0) & vbTab & mv_Copyright & Environment.NewLine & _Resources(1) & vbTab & Version().ToString, "About", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Sub

        ''' <summary>
        ''' Chains each code page 1252 byte with the previous plain byte: out(i) = (plain(i) Xor
        ''' previous plain byte, 127 for the first) + i + 1, wrapped to 0..255. For example, 'A'
        ''' (65) at index 0 gives (65 Xor 127) + 1 = 62 + 1 = 63.
        ''' </summary>
        Protected Overrides Function XEncode(ByVal Value As String) As Byte()
            Dim ISOEncoding As Encoding = System.Text.Encoding.GetEncoding(1252)
            Dim bBuffer() As Byte = ISOEncoding.GetBytes(Value)
            Dim bOld, bNew As Byte, iPos As Integer
            bNew = 127
            For i As Integer = 0 To bBuffer.GetUpperBound(0)
                bOld = bBuffer(i) : iPos = (bOld Xor bNew) + i + 1
                If iPos > 255 Then iPos -= 256
                bBuffer(i) = CByte(iPos) : bNew = bOld
            Next
            Return bBuffer
        End Function

        ''' <summary>
        ''' Inverts XEncode by subtracting i + 1 with wrap and then XOR-ing with the previously
        ''' recovered byte (127 for the first), so 63 at index 0 gives 62 Xor 127 = 65. Returns a
        ''' new array of the same length and leaves Value untouched.
        ''' </summary>
        Protected Overrides Function XDecode(ByVal Value() As Byte) As Byte()
            Dim iPos, bNew As Integer : bNew = 127 : Dim bBuffer(Value.GetUpperBound(0)) As Byte
            For i As Integer = 0 To bBuffer.GetUpperBound(0)
                iPos = Value(i) - (i + 1)
                If iPos < 0 Then iPos += 256
                iPos = iPos Xor bNew : bBuffer(i) = CByte(iPos) : bNew = bBuffer(i)
            Next
            Return bBuffer
        End Function

        Protected Overrides Function Decode(ByVal Value() As Byte) As String
            ' Empty or Nothing input marks the content as uncoded and returns a single Chr(0)
            ' character rather than an empty string.
            If Value Is Nothing OrElse Value.Length = 0 Then mv_CodeType = CodeType.UnCoded : Return Chr(0) ' Keine Daten

            Dim iNo As Integer

            ' Only the first three bytes at most are read as the header; shorter inputs can never
            ' match and fall through to plain text.
            Dim sText As String = System.Text.Encoding.GetEncoding(1252).GetString(Value, 0, Math.Min(3, Value.Length))
            ' Überprüfen auf Code (^)1
            If sText = C_HEAD_CODE1 Then
                ' XDecode returns a fresh array, so the in-place XOR with 127 below changes only
                ' this local table, not mv_bCodeKey.
                Dim bCodeKey() As Byte = XDecode(mv_bCodeKey) ' Code-Schlüssel
                Dim bTable() As Byte = bCodeKey ' Decode Schlüssel -> Tabelle
                For iT As Integer = 0 To bTable.GetUpperBound(0) : bTable(iT) = bTable(iT) Xor 127 : Next ' Einfache Verschlüsselung
                mv_CodeType = CodeType.Code1
                ' Code1 is a plain repeating XOR from byte 3 on, with the table index wrapping at
                ' its length. Value is overwritten in place, so the caller's array holds the
                ' decoded bytes afterwards.
                iNo = 0 : For iV As Integer = 3 To Value.GetUpperBound(0) : Value(iV) = Value(iV) Xor bTable(iNo) : iNo += 1 : If iNo >= bTable.Length Then iNo = 0
                Next : Return System.Text.Encoding.GetEncoding(1252).GetString(Value, 3, Value.Length - 3)
            ElseIf sText = C_HEAD_CODE2 Then
                Dim bCodeKey() As Byte = XDecode(mv_bCodeKey) ' Code-Schlüssel
                Dim bTable() As Byte = bCodeKey ' Decode Schlüssel -> Tabelle
                For iT As Integer = 0 To bTable.GetUpperBound(0) : bTable(iT) = bTable(iT) Xor 127 : Next
                ' bNew carries the previous cipher byte and starts at 0.
                Dim bOld, bNew As Integer : mv_CodeType = CodeType.Code2 ' Einfache Verschlüsselung
                iNo = 0
                For iV As Integer = 3 To Value.GetUpperBound(0)
                    ' Reverses the chaining of Encode's Code2 branch: subtract the previous cipher
                    ' byte, wrap by 255 as that branch does, then XOR with the table. For example,
                    ' previous cipher 100 and current 45 give 45 - 100 = -55, plus 255 = 200, then
                    ' 200 Xor the table byte.
                    bOld = Value(iV) - bNew
                    If bOld < 0 Then bOld += 255
                    bOld = CByte(bOld) Xor bTable(iNo)
                    bNew = Value(iV)
                    Value(iV) = CByte(bOld)
                    iNo += 1 : If iNo >= bTable.Length Then iNo = 0
                Next
                Return System.Text.Encoding.GetEncoding(1252).GetString(Value, 3, Value.Length - 3)
            ElseIf sText = C_HEAD_CODE3 Then
                Dim bCodeKey() As Byte = XDecode(mv_bCodeKey) ' Code-Schlüssel
                Dim bTable() As Byte = bCodeKey ' Decode Schlüssel -> Tabelle
                For iT As Integer = 0 To bTable.GetUpperBound(0) : bTable(iT) = bTable(iT) Xor 127 : Next
                Dim bOld, bNew As Integer : mv_CodeType = CodeType.Code3 ' Einfache Verschlüsselung
                iNo = 0
                For iV As Integer = 3 To Value.GetUpperBound(0)
                    ' Same as Code2 but wrapped by 256, which exactly inverts the addition in
                    ' Encode's Code3 branch.
                    bOld = Value(iV) - bNew
                    If bOld < 0 Then bOld += 256
                    bOld = CByte(bOld) Xor bTable(iNo)
                    bNew = Value(iV)
                    Value(iV) = CByte(bOld)
                    iNo += 1 : If iNo >= bTable.Length Then iNo = 0
                Next
                Return System.Text.Encoding.GetEncoding(1252).GetString(Value, 3, Value.Length - 3)
            End If
            ' Ohne Verschlüsselung
            mv_CodeType = CodeType.UnCoded
            ' Without a known header, the whole buffer, including its first three bytes, is the
            ' text.
            Return System.Text.Encoding.GetEncoding(1252).GetString(Value)
        End Function

        Protected Overrides Function Encode(ByVal Value As String, ByVal ct As CodeType) As Byte()
            Dim bReturn() As Byte, bCodeKey() As Byte, bTable() As Byte
            Select Case ct ' Codierung prüfen
                Case CodeType.Code1
                    ' The output holds three header bytes plus one byte per character, since code
                    ' page 1252 writes each character as a single byte.
                    ReDim bReturn(Value.Length + 2) : bCodeKey = XDecode(mv_bCodeKey) : bTable = bCodeKey
                    For iT As Integer = 0 To bTable.GetUpperBound(0) : bTable(iT) = bTable(iT) Xor 127 : Next ' Einfache Verschlüsselung
                    ' XORs from index 3 with the repeating table; Decode's Code1 branch undoes
                    ' this with the same table.
                    System.Text.Encoding.GetEncoding(1252).GetBytes(C_HEAD_CODE1, 0, 3, bReturn, 0) : System.Text.Encoding.GetEncoding(1252).GetBytes(Value, 0, Value.Length, bReturn, 3) : Dim iTable As Integer = 0 : For iV As Integer = 3 To bReturn.GetUpperBound(0) : bReturn(iV) = bReturn(iV) Xor bTable(iTable) : iTable += 1 : If iTable >= bTable.Length Then iTable = 0
                    Next : Return bReturn
                Case CodeType.Code2
                    ReDim bReturn(Value.Length + 2) : bCodeKey = XDecode(mv_bCodeKey) : bTable = bCodeKey
                    For iT As Integer = 0 To bTable.GetUpperBound(0) : bTable(iT) = bTable(iT) Xor 127 : Next ' Einfache Verschlüsselung
                    System.Text.Encoding.GetEncoding(1252).GetBytes(C_HEAD_CODE2, 0, 3, bReturn, 0) : System.Text.Encoding.GetEncoding(1252).GetBytes(Value, 0, Value.Length, bReturn, 3) : Dim iTable As Integer = 0 : Dim bOld, bNew As Integer
                    For iV As Integer = 3 To bReturn.GetUpperBound(0)
                        ' Each output byte is the XOR-ed byte plus the previous output byte (0 for
                        ' the first), wrapped by 255. For example, an XOR result of 200 after a
                        ' previous output of 100 gives 300 - 255 = 45.
                        bNew = (bReturn(iV) Xor bTable(iTable)) + bOld
                        If bNew > 255 Then bNew -= 255
                        bReturn(iV) = CByte(bNew) : bOld = bNew
                        iTable += 1 : If iTable >= bTable.Length Then iTable = 0
                    Next : Return bReturn
                Case CodeType.Code3
                    ReDim bReturn(Value.Length + 2) : bCodeKey = XDecode(mv_bCodeKey) : bTable = bCodeKey
                    For iT As Integer = 0 To bTable.GetUpperBound(0) : bTable(iT) = bTable(iT) Xor 127 : Next ' Einfache Verschlüsselung
                    System.Text.Encoding.GetEncoding(1252).GetBytes(C_HEAD_CODE3, 0, 3, bReturn, 0) : System.Text.Encoding.GetEncoding(1252).GetBytes(Value, 0, Value.Length, bReturn, 3) : Dim iTable As Integer = 0 : Dim bOld, bNew As Integer
                    For iV As Integer = 3 To bReturn.GetUpperBound(0)
                        ' Chains as in Code2 but wraps by 256, so XOR results of 81 and then 81
                        ' give outputs of 81 and then 162.
                        bNew = (bReturn(iV) Xor bTable(iTable)) + bOld
                        If bNew > 255 Then bNew -= 256
                        bReturn(iV) = CByte(bNew) : bOld = bNew
                        iTable += 1 : If iTable >= bTable.Length Then iTable = 0
                    Next : Return bReturn
            End Select
            ' UnCoded, and any value without a matching Case, gives plain code page 1252 bytes
            ' with no header.
            Return System.Text.Encoding.GetEncoding(1252).GetBytes(Value)
        End Function

        ''' <summary>
        ''' Setzt den Code-Schlüssel aus einem String
        ''' </summary>
        Public WriteOnly Property CodeStr As String
            Set(value As String)
                ' A key of eight characters or fewer is reported through the error container and
                ' the old key is kept. A longer string is stored XEncoded, so the XDecode in
                ' Encode and Decode recovers its code page 1252 bytes.
                If value.Length > 8 Then
                    mv_bCodeKey = XEncode(value)
                Else
                    [Error].Raise(-2147221498, _Resources(23), "", value)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Setzt den Code-Schlüssel
        ''' </summary>
        Public WriteOnly Property Code As Byte()
            Set(value As Byte())
                ' Raw bytes are stored as given, but Encode and Decode pass mv_bCodeKey through
                ' XDecode, so these bytes are treated as already XEncoded. The array reference
                ' itself is kept, so later changes by the caller alter the key.
                If value.Length > 8 Then
                    mv_bCodeKey = value
                Else
                    [Error].Raise(-2147221498, _Resources(23), "", value)
                End If
            End Set
        End Property

        Protected Overrides Function _InternLoad() As INI.FileBase
            ' Rebuilds a Key from the same decoded parts sx checks, so the new File for mv_sFile
            ' passes the check. It gets a fresh error container and the default mv_bCodeKey, not
            ' this instance's.
            Dim s As String = XCode(Test, Code1, Code2), aTests() As String = s.Split("!"c)

            Return New File(mv_sFile, New Key(aTests(0), aTests(1), aTests(2)))

        End Function

        Public Overrides Function Version() As String
            ' Returned as text with a comma, and About shows it unchanged.
            Return "7,3"
        End Function

        Public Overrides Sub LoadFromMemory(ByVal Buffer() As Byte)
            ' The buffer is dropped silently unless sx succeeded.
            If _Run Then MyBase.LoadFromMemory(Buffer)
        End Sub

        Public Overrides Sub LoadFromMemory(ByVal Buffer As String)
            ' Not gated by _Run; the stream constructors load through this overload.
            MyBase.LoadFromMemory(Buffer)
        End Sub

#End Region

#Region " Überschriebene Eigenschaften "

        Public Overrides Property FileName() As String
            Get
                Return MyBase.FileName
            End Get
            Set(ByVal Value As String)
                ' Assignments are ignored while _Run is False, but reading always returns the base
                ' value.
                If _Run Then MyBase.FileName = Value
            End Set
        End Property

        Public Overrides Function Save(Optional ByVal Force As Boolean = False) As Boolean
            ' Save and SaveAs report False without touching FileBase while the instance is gated.
            If _Run Then Return MyBase.Save(Force)
            Return False
        End Function

        Public Overrides Function SaveAs(ByVal Name As String) As Boolean
            If _Run Then Return MyBase.SaveAs(Name)
            Return False
        End Function

        ''' <summary>
        ''' Gibt den in-Memory-Inhalt der Klasse im Codierten Format zurück.
        ''' </summary>
        ''' <returns>Der Codierte Inhalt des INI's.</returns>
        ''' <remarks>Falls kein INI-Datei aktiv ist wird ein Leerstring zurückgegeben.</remarks>
        Public Overrides Function SaveToMemory() As String
            ' A gated instance returns an empty string without calling FileBase.
            If Not _Run Then Return ""
            Return MyBase.SaveToMemory()
        End Function

#End Region

    End Class

End Namespace
