' String helpers for text that was read with the wrong character set. IsCharSetASCII7 and
' IsCharSetUTF8 classify text by treating each character's value as a byte. CanConvertFromDefault
' and ClearText use that classification to decide how to re-decode. The conversion functions
' re-interpret text by encoding it with one encoding and decoding the bytes with another, so UTF-8
' bytes shown as ANSI characters become readable again. Beside these are self-contained helpers
' for cutting at a NUL, decoding Java-style escapes, and an RC4 stream cipher over
' default-code-page bytes.
Imports System.Text

Public Module TextExtension

    ' Zeichen der Escape-Sequenzen \" \' \\
    Public Const vbDoubleQuote As Char = ChrW(34)
    Public Const vbQuote As Char = ChrW(39)
    Public Const vbBackslah As Char = ChrW(92)

    ''' <summary>
    ''' prüft ob der in einem Text vorhanden Zeichensatz im ANSI-Bereich (0...127) liegt
    ''' </summary>
    ''' <param name="Text"></param>
    ''' <returns></returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function IsCharSetASCII7(ByVal Text As String) As Boolean
        ' Null or empty text counts as ASCII here, unlike IsCharSetUTF8, which returns False for
        ' it, so CanConvertFromDefault returns False early for empty input.
        If String.IsNullOrEmpty(Text) Then
            Return (True)
        End If
        For P = 0 To Text.Length - 1
            ' Any UTF-16 code unit of 128 or above makes the text non-ASCII; the empty Case < 128
            ' just moves on.
            Select Case AscW(Text(P))
                Case < 128
                Case Else
                    Return (False)
            End Select
        Next
        Return True
    End Function

    ''' <summary>
    ''' prüfen, ob ein String utf8-Codiert ist
    ''' </summary>
    ''' <param name="Text">der zu prüfende Text</param>
    ''' <returns>True = der Text ist als UTF8-String anzusehen</returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function IsCharSetUTF8(ByVal Text As String) As Boolean
        If String.IsNullOrEmpty(Text) Then
            Return (False)
        End If
        ' Result is never changed, so every way out of the loop other than the early returns
        ' yields True.
        Dim Result As Boolean = True
        Try
            Dim Length, I As Integer
            Dim Value As Integer
            Length = Text.Length - 1
            I = 0
            ' Each character's Asc value is treated as one byte, and the UTF-8 structure is
            ' checked: a lead value of 192–223 needs one continuation value of 128–191, 224–239
            ' needs two and 240–244 needs three. For example, 195 followed by 164 passes, while
            ' 195 followed by 65 returns False.
            Do While (I <= Length)
                Value = Asc(Text(I))
                Select Case Value
                    Case 192 To 223
                        I = (I + 1)
                        Value = Asc(Text(I))
                        Select Case Value
                            Case 128 To 191
                            Case Else
                                Return (False)
                        End Select
                    Case 224 To 239
                        For J As Integer = 0 To 1
                            I = I + 1
                            Value = Asc(Text(I))
                            Select Case Value
                                Case 128 To 191
                                Case Else
                                    Return (False)
                            End Select
                        Next
                    Case 240 To 244
                        For J As Integer = 0 To 2
                            I = I + 1
                            Value = Asc(Text(I))
                            Select Case Value
                                Case 128 To 191
                                Case Else
                                    Return (False)
                            End Select
                        Next
                    ' Values up to 127 are single characters; anything else at a lead position,
                    ' such as a stray 128–191 or a value of 245 and above, rejects the text.
                    Case Is <= 127
                    Case Else
                        Return False
                End Select
                I = (I + 1)
            Loop
        Catch
            Return False
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' prüft, ob im Anwendungspfad Zeichen vorkommen, die über den ANSI Zeichensatz 1252 hinaus gehen
    ''' </summary>
    ''' <param name="Text"></param>
    <System.Runtime.CompilerServices.Extension()>
    Public Function CanConvertFromDefault(ByVal Text As String) As Boolean
        ' Only text that is non-ASCII but has UTF-8 byte structure can reach the code-page test
        ' below.
        If IsCharSetASCII7(Text) Then
            Return (False)
        End If
        If Not IsCharSetUTF8(Text) Then
            Return (False)
        End If
        ' Builds a NUL sentinel that cannot occur in the text: it starts as one NUL and grows to
        ' 3, 7, 15 and so on while NUL+sentinel+NUL is found. For example, text holding three NULs
        ' stops the growth at three, and the wrapped sentinel then has five.
        Dim TestString As String = vbNullChar
        Do While Text.Contains(vbNullChar & TestString & vbNullChar)
            TestString = TestString & vbNullChar & TestString
        Loop
        TestString = vbNullChar & TestString & vbNullChar
        ' The default code page is used with the sentinel as replacement fallback, so any
        ' character it cannot represent becomes the sentinel; finding the sentinel after decoding
        ' means the text does not fit that code page.
        Dim bValue As Byte() = System.Text.Encoding.GetEncoding(0, New System.Text.EncoderReplacementFallback(TestString), New System.Text.DecoderReplacementFallback(TestString)).GetBytes(Text)
        If System.Text.Encoding.Default.GetString(bValue).Contains(TestString) Then
            Return (False)
        End If
        Return (True)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function ConvertAnsi2UTF8(ByVal Text As String) As String
        ' The UTF-8 bytes are read as default-code-page characters, so each non-ASCII character
        ' turns into several characters; ConvertUTF82Ansi performs the reverse re-interpretation.
        Return System.Text.Encoding.Default.GetString(System.Text.Encoding.UTF8.GetBytes(Text))
    End Function

    Public Function ConvertUTF82Ansi(ByVal Text As String) As String
        ' Takes the default-code-page bytes of the text and decodes them as UTF-8; ClearText uses
        ' this when text looks like UTF-8 read as ANSI.
        Return System.Text.Encoding.UTF8.GetString(System.Text.Encoding.Default.GetBytes(Text))
    End Function
    Public Function ConvertUTF322Ansi(ByVal Text As String) As String
        ' Decodes the default-code-page bytes as UTF-32, so every four bytes form one resulting
        ' character.
        Return System.Text.Encoding.UTF32.GetString(System.Text.Encoding.Default.GetBytes(Text))
    End Function

    ''' <summary>
    ''' gibt nur den Teil bis zum NULLByte zurück
    ''' </summary>
    ''' <param name="Text"></param>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ASCIIZ(ByVal Text As String) As String
        ' Null or empty gives an empty string, and text without a NUL is returned whole; for
        ' example, "ab" & NUL & "cd" yields "ab".
        If String.IsNullOrEmpty(Text) Then
            Return ("")
        End If
        Dim I As Integer = Text.IndexOf(ChrW(0))
        Select Case I
            Case -1
                Return (Text)
        End Select
        Return (Text.Substring(0, I))
    End Function

    ''' <summary>
    ''' aus einem Text im Javastil ein normaler Text (Zeichencodierung)
    ''' </summary>
    ''' <param name="Text"></param>
    ''' <returns></returns>
    Public Function JavaText2String(ByVal Text As String) As String
        If String.IsNullOrEmpty(Text) Then
            Return ("")
        End If
        Dim SB As New System.Text.StringBuilder
        For I As Integer = 0 To Text.Length - 1
            Dim C As Char = Text(I)
            Select Case C
                Case Chr(92)
                    Try
                        ' An escape letter not listed below appends nothing, so both the backslash
                        ' and that letter are dropped. A trailing backslash makes Text(I) throw,
                        ' and the outer Catch ends decoding there.
                        I = (I + 1)
                        C = Text(I)
                        Select Case C
                            Case Chr(98) : SB.Append(Chr(8))
                            Case Chr(116) : SB.Append(Chr(9))
                            Case Chr(110) : SB.Append(Chr(10))
                            Case Chr(102) : SB.Append(Chr(12))
                            Case Chr(114) : SB.Append(Chr(13))
                            Case Chr(34) : SB.Append(vbDoubleQuote)
                            Case Chr(39) : SB.Append(vbQuote)
                            Case Chr(92) : SB.Append(vbBackslah)
                            Case Chr(117)
                                I = (I + 1)
                                Try
                                    SB.Append(ChrW(Integer.Parse(Text.Substring(I, 4), System.Globalization.NumberStyles.AllowHexSpecifier)))
                                Catch ex As Exception
                                End Try
                                I = (I + 3)
                            Case Chr(48) To Chr(55)
                                Dim U As Integer = 0
                                Dim Anzahl As Integer = 0
                                Try
                                    For X As Integer = 0 To 2
                                        C = Text(I + X)
                                        Select Case C
                                            Case Chr(48) To Chr(55)
                                                U = (U << 3)
                                                U = (U + Asc(C) - 48)
                                                Anzahl = (Anzahl + 1)
                                            Case Else
                                                Exit For
                                        End Select
                                    Next
                                Catch ex As Exception
                                End Try
                                I = (I + Anzahl - 1)
                                SB.Append(Chr(U))
                        End Select
                    Catch ex As Exception
                        Exit For
                    End Try
                Case Else
                    SB.Append(C)
            End Select
        Next
        ' The Finally clears the builder only after ToString has already produced the returned
        ' string.
        Try
            Return SB.ToString
        Finally
            SB.Clear()
        End Try
    End Function

    ''' <summary>
    ''' De- and Encrypt String By RC4-Algo
    ''' </summary>
    ''' <param name="strText">Text to De- or Encrypt</param>
    ''' <param name="strPwd">Pwd for De- En Cryption</param>
    ''' <returns>De- Encrypted String</returns>
    ''' <remarks></remarks>
    Public Function RC4(ByVal strText As String, ByVal strPwd As String) As String
        Dim i, j, a As Integer
        Dim nCount As Byte
        Dim Temp(), byText() As Byte
        Dim byBuffer(255) As Byte

        If String.IsNullOrEmpty(strPwd) Then
            Return ("")
        End If
        If String.IsNullOrEmpty(strText) Then
            Return ""
        End If
        ' The password is cut to 256 characters before it is converted to default-code-page bytes
        ' for the key schedule.
        If strPwd.Length > 256 Then
            Temp = System.Text.Encoding.Default.GetBytes(strPwd.Substring(0, 256))
        Else
            Temp = System.Text.Encoding.Default.GetBytes(strPwd)
        End If

        ' The key schedule starts from the identity permutation 0–255.
        For i = 0 To 255
            byBuffer(i) = CByte(i)
        Next

        ' Each position is swapped with j, which accumulates the permutation byte and a password
        ' byte chosen by cycling over the index; And binds looser than +, so the whole sum is
        ' taken modulo 256.
        For i = 0 To 255
            j = (j + byBuffer(i) + Temp(i Mod strPwd.Length) And 255)
            nCount = byBuffer(i)
            byBuffer(i) = byBuffer(j)
            byBuffer(j) = nCount
        Next
        ' Both indices restart at zero for keystream generation.
        i = 0 : j = 0

        byText = System.Text.Encoding.Default.GetBytes(strText)
        ' Each text byte is XORed with a keystream byte taken from the evolving permutation, so
        ' encrypting and decrypting are the same operation with the same password.
        For a = 0 To Len(strText) - 1
            i = (i + 1) And 255
            j = (j + byBuffer(i)) And 255
            nCount = byBuffer(i)
            byBuffer(i) = byBuffer(j)
            byBuffer(j) = nCount
            ' CInt keeps the sum of two bytes in Integer arithmetic, since Byte plus Byte would be
            ' evaluated as Byte and overflow above 255, before And 255 wraps the index.
            byText(a) = byText(a) Xor byBuffer(CInt(byBuffer(i)) + byBuffer(j) And 255)
        Next

        Return System.Text.Encoding.Default.GetString(byText)
    End Function


    Private Function ClearJavaText00000000000000__000(ByVal Text As String) As String

        Static Original As String = "öäü"
        Static Replacement As String = "1"
        If String.IsNullOrEmpty(Text) Then Return ""
        Dim SB As New StringBuilder(Text.Length)
        Dim I As Integer = -1
        For Z As Integer = 0 To Text.Length - 1
            I = Original.IndexOf(Text(Z))
            Select Case I
                Case Is <> -1
                    SB.Append(Replacement(I))
                Case Else
                    SB.Append(Text(Z))
            End Select
        Next
        Return SB.ToString
    End Function

    ''' <summary>
    ''' entfernt fehlerhafte kodierung
    ''' </summary>
    ''' <param name="Text">text welcher kodiert werden soll</param>
    ''' <returns></returns>
    Public Function ClearText(ByVal Text As String) As String
        Select Case True
            Case Text Is Nothing
                Return ("")
        End Select
        ' Prefixes are tested in order and the first match decides the re-decoding; the marks
        ' checked are the UTF-8, UTF-16 big-endian, UTF-16 little-endian and UTF-7 byte order
        ' marks as they appear when read as default-code-page characters.
        Select Case Text.StartsWith(Chr(239) & Chr(187) & Chr(191))
            Case True
                Return (ConvertUTF82Ansi(Text))
        End Select
        Select Case Text.StartsWith(Chr(254) & Chr(255))
            Case True
                Return (System.Text.Encoding.BigEndianUnicode.GetString(System.Text.Encoding.Default.GetBytes(Text)))
        End Select
        Select Case Text.StartsWith(Chr(255) & Chr(254))
            Case True
                Return (System.Text.Encoding.Unicode.GetString(System.Text.Encoding.Default.GetBytes(Text)))
        End Select
        Select Case Text.StartsWith(Chr(255) & Chr(254) & "")
            Case True
                Return (System.Text.Encoding.UTF32.GetString(System.Text.Encoding.Default.GetBytes(Text)))
        End Select
        Select Case Text.StartsWith("+/v")
            Case True
                Return (System.Text.Encoding.UTF7.GetString(System.Text.Encoding.Default.GetBytes(Text)))
        End Select
        ' Without a mark, text whose characters form valid UTF-8 sequences is re-decoded as UTF-8;
        ' pure ASCII text also passes this check.
        Select Case IsCharSetUTF8(Text)
            Case True
                Return (ConvertUTF82Ansi(Text))
        End Select
        Return (Text)
    End Function

End Module
