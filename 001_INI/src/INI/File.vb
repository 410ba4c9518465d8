Imports System.IO
Imports System.Text
Imports System.Windows.Forms

Imports INI.ErrorCollection

Namespace INI
	
''' <summary>
''' Class file.
''' All input- and output-procedure. 
''' </summary>
<DebuggerDisplay("INI.File({mv_sFile}): Count = {Count}")> _
Public NotInheritable Class File
Inherits FileBase	
	
#Region "Variables"

	' Code key: 60 bytes, to be set with the real key.
	Private mv_bCodeKey() As Byte = New Byte(59) {}
	''' <summary>
	''' Code1 and Code2 form a substitution pair for XCode, which swaps a character found at index i
	''' of Code1 for the character at index i of Code2. Both strings are joined from two literals so
	''' that the double quote character can sit inside them.
	''' </summary>
	Private Shared Code1 As String = _
		"!" + """#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~"
	Private Shared Code2 As String = _
		"PQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~!" + """#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNO"
	''' <summary>
	''' Test is stored in substituted form. TestKey and _InternLoad pass it through XCode and split
	''' the result on "!", taking the first three parts as the expected Name, Value and Comment of a
	''' Key.
	''' </summary>
	Private Shared Test As String = "!:=H@FD6< (6C?6CP``_d`hf_P&D6Ci `"

	''' <summary>
	''' Starts False, and only a successful TestKey sets it to True. While it is False, the FileName
	''' setter, the byte LoadFromMemory, Save, SaveAs and SaveToMemory return at once without doing
	''' their work.
	''' </summary>
	Private _Run As Boolean = false
	
#End Region
	
#Region "Public Constructors"
	
	''' <summary>
	''' The key is checked before anything else, so a rejected key throws INISecurityException and
	''' no section is created. After that, one active section is created, sharing this file's error
	''' container and this file as owner, and it becomes the first entry of the section list.
	''' </summary>
	Public Sub New(ByVal Key As INI.Key)
		MyBase.New()
	
	  If TestKey(Key)=false Then
	  	Throw new INISecurityException
	  End If	  
	  
		Me.Error = New ErrorCollection.ErrorContainer
		Me._ActiveSection = New INI.Section(Me.Error, me)
		Me._ActiveSection.INIType = Me.mv_lType
		Me._aSections.Add(Me._ActiveSection)

	End Sub

	''' <summary>
	''' Works like the key-only constructor, but it reuses the caller's error container when one is
	''' given, so several files can report into one collection. Nothing falls back to a new
	''' container.
	''' </summary>
	Public Sub New(ByVal oErrContainer As ErrorCollection.ErrorContainer, ByVal Key As Key)
		MyBase.New()
			
	  If TestKey(Key)=false Then
	  	Throw new INISecurityException
	  End If
	  
		If oErrContainer Is Nothing Then
			Me.Error = New ErrorCollection.ErrorContainer
		Else
			Me.Error = oErrContainer
		End If
		Me._ActiveSection = New INI.Section(Me.Error, me)
		Me._ActiveSection.INIType = Me.mv_lType
		Me._aSections.Add(Me._ActiveSection)

	End Sub

	''' <summary>
	''' TestKey must succeed before FileName is assigned, because the FileName setter ignores the
	''' value while _Run is still False.
	''' </summary>
	Public Sub New(ByVal sFile As String, ByVal Key As Key)
		MyBase.New()
		
		If TestKey(Key)=false Then
			Throw new INISecurityException
		End If	    
		
		Me.Error = New ErrorContainer
		Me.FileName = sFile
	End Sub

	Public Sub New(ByVal sFile As String, ByVal oErrContainer As ErrorContainer, ByVal Key As Key)
		MyBase.New()
		
	  If TestKey(Key)=false Then
	  	Throw new INISecurityException
	  End If    
	  
		If oErrContainer Is Nothing Then
			Me.Error = New ErrorContainer
		Else
			Me.Error = oErrContainer
		End If
		Me.FileName = sFile
	End Sub

	Public Sub New(ByVal oStream As System.IO.Stream, ByVal Key As Key)
		MyBase.New()
		
		Dim bTemp() As Byte
		Dim x As Integer
		Dim p As Integer
		Dim c As Integer
		
		' The buffer holds exactly Length bytes, so the stream must support Length. CInt throws
		' OverflowException if that length does not fit in an Integer.
		bTemp = New Byte(CInt(oStream.Length - 1)) {}
		p = Math.Min(CInt(oStream.Length), 4096)
		c = 0
		' Read may return fewer bytes than requested, so c keeps the running total. The loop ends
		' when Read returns 0 or the buffer is full, and p is shrunk so the last read fits. For
		' example, with Length 10000 two reads bring c to 8192, then p becomes 1808.
		Do
			x = oStream.Read(bTemp, c, p)
			If x = 0 Then Exit Do
			c += x
		If c >= bTemp.Length Then Exit Do
		If c + p >= bTemp.Length Then p = bTemp.Length - c
		Loop

		' Decode strips any C1, C2 or C3 header and turns the bytes into text, and the string
		' overload of LoadFromMemory then parses that text.
		Me.LoadFromMemory(Decode(bTemp))
		Me._LoadSuccess = True
	End Sub

	Public Sub New(ByVal oStream As System.IO.Stream, ByVal StreamLength As Integer, ByVal Key As Key)
		MyBase.New()
		
		Dim bTemp() As Byte
		Dim x As Integer
		Dim p As Integer
		Dim c As Integer
		
		' The caller supplies the size here, so a stream without Length can be read. If the stream
		' ends early, the unread tail stays zero bytes and is still decoded.
		bTemp = New Byte(StreamLength - 1) {}
		p = Math.Min(StreamLength, 4096)
		c = 0
		Do
			x = oStream.Read(bTemp, c, p)
			If x = 0 Then Exit Do
			c += x
		If c >= bTemp.Length Then Exit Do
		If c + p >= bTemp.Length Then p = bTemp.Length - c
		Loop

		Me.LoadFromMemory(Decode(bTemp))
		Me._LoadSuccess = True
	End Sub

#End Region
	
#Region "Shared functions"
	
	''' <summary>
	''' Substitutes each character on its own, and characters that are not in Code1 pass through
	''' unchanged. For example, with Code1 "abc" and Code2 "xyz", the text "cab!" becomes "zxy!".
	''' </summary>
	Public Shared Function XCode(ByVal Text As String, _
	ByVal Code1 As String, _
	ByVal Code2 As String) As String
		Dim result As New StringBuilder(Text.Length)
		Dim i As Integer
		Dim code As Integer
		
		For i = 0 To Text.Length - 1
			code = Code1.IndexOf(Text.Chars(i))
			If code > -1 Then
				result.Append(Code2.Chars(code))
			Else
				result.Append(Text.Chars(i))
			End If
		Next

		Return result.ToString()
	End Function
	
#End Region

#Region "Private Procedures"

	''' <summary>
	''' Succeeds only if all three Key fields equal the three decoded parts of Test. As a side
	''' effect it sets _Run, which unlocks loading and saving for this instance.
	''' </summary>
	Private Function TestKey(ByVal Key As Key) As Boolean
	 	Dim s As String
	 	s = XCode(Test, Code1, Code2)
	  
		Dim m() As String = s.Split("!"c)
	  
	  If Key.Name = m(0) AndAlso _
	     Key.Value = m(1) AndAlso _
	     Key.Comment = m(2) Then _
	     _Run = True : Return True
	     
	  Return False
	End Function
	
#End Region

#Region "Overrides"

    Public Overrides Sub About()
        MessageBox.Show(FileBase._Resources(0) & ": " & mv_Copyright _
        & Environment.NewLine & FileBase._Resources(1) & ": " & Version().ToString, _
                "File", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Converts the text to Windows-1252 bytes. Each byte is XORed with the previous plain byte
    ''' (127 before the first one), then position+1 is added, wrapping at 256. For example, "A" (65)
    ''' at position 0 gives 65 Xor 127 = 62, plus 1, which is 63.
    ''' </summary>
    Protected Overrides Function XEncode(ByVal sPattern As String) As Byte()
        Dim bRet() As Byte = Text.Encoding.GetEncoding(1252).GetBytes(sPattern)
        Dim c As Byte
        Dim o As Byte
        Dim b As Integer
        Dim l As Integer

        c = 127
        For l = 0 To bRet.GetUpperBound(0)
            o = bRet(l)

            b = (o Xor c) + l + 1
            If b > 255 Then b -= 256
            bRet(l) = CByte(b)
            c = o
        Next
        Return bRet
    End Function

    ''' <summary>
    ''' Reverses XEncode: subtract position+1 with wraparound, then XOR with the previously decoded
    ''' byte, starting from 127. For example, 63 at position 0 gives 62, and 62 Xor 127 = 65.
    ''' </summary>
    Protected Overrides Function XDecode(ByVal aPattern() As Byte) As Byte()
        Dim lKey As Integer
        Dim l As Integer
        Dim lChar As Integer
        Dim bRet() As Byte

        lKey = 127
        ReDim bRet(aPattern.GetUpperBound(0))
        For l = 0 To bRet.GetUpperBound(0)
            lChar = aPattern(l) - (l + 1)
            If lChar < 0 Then lChar += 256
            lChar = lChar Xor lKey
            bRet(l) = CByte(lChar)
            lKey = bRet(l)
        Next
        Return bRet
    End Function

    ''' <summary>
    ''' The first three bytes choose the scheme, and the body starts at index 3. The C1, C2 and C3
    ''' branches decode aCodeTable in place, so the caller's array is changed.
    ''' </summary>
    Protected Overrides Function Decode(ByVal aCodeTable() As Byte) As String
        Dim l As Integer
        Dim c As Integer
        Dim lChar As Integer
        Dim lPredeceased As Integer
        Dim a() As Byte
        Dim x As Integer
        Dim i As Integer

        '/* no code table */'
        If aCodeTable Is Nothing OrElse _
         aCodeTable.GetLength(0) = 0 Then
            Me.mv_CodeType = INI.CodeType.UnCoded
            Return ""
        End If

        Dim sCodeType As String = _
         System.Text.Encoding.GetEncoding(1252).GetString(aCodeTable, 0, Math.Min(3, aCodeTable.Length))

        If sCodeType = "C1" & vbNullChar Then
            ' Each key stream byte is XDecode of the stored key XORed with 127, exactly as Encode
            ' builds it. This keeps both directions in step.
            a = XDecode(Me.mv_bCodeKey)
            For l = 0 To a.GetUpperBound(0)
                a(l) = CByte(a(l) Xor 127)
            Next
            Me.mv_CodeType = INI.CodeType.Code1
            ' C1 XORs body byte i with key byte (i-3) modulo the key length, which makes the step
            ' its own inverse.
            For l = 3 To aCodeTable.GetUpperBound(0)
                aCodeTable(l) = CByte(aCodeTable(l) Xor a(c))
                c += 1
                If c >= a.Length Then c = 0
            Next
            Return Text.Encoding.GetEncoding(1252).GetString(aCodeTable, 3, aCodeTable.Length - 3)
        ElseIf sCodeType = "C2" & vbNullChar Then

            a = XDecode(Me.mv_bCodeKey)
            For l = 0 To a.GetUpperBound(0)
                a(l) = CByte(a(l) Xor 127)
            Next

            Me.mv_CodeType = INI.CodeType.Code2
            For l = 3 To aCodeTable.GetUpperBound(0)
                ' C2 chains on the previous stored (encoded) byte, matching Encode's j. It
                ' subtracts that byte, wraps by adding 255 as Encode wraps by subtracting 255, and
                ' then XORs with the key byte.
                lChar = aCodeTable(l) - lPredeceased

                If lChar < 0 Then lChar += 255

                lChar = CByte(lChar) Xor a(c)
                lPredeceased = aCodeTable(l)
                aCodeTable(l) = CByte(lChar)
                c += 1
                If c >= a.Length Then c = 0
            Next

            Return Text.Encoding.GetEncoding(1252).GetString(aCodeTable, 3, aCodeTable.Length - 3)
        ElseIf sCodeType = "C3" & vbNullChar Then

            Dim aKey As Byte()
            Dim Pre As Integer

            aKey = XDecode(Me.mv_bCodeKey)
            For i = 0 To aKey.GetUpperBound(0)
                aKey(i) = CByte(aKey(i) Xor 127)
            Next

            Me.mv_CodeType = INI.CodeType.Code3
            For i = 3 To aCodeTable.GetUpperBound(0)
                ' C3 is C2 with wraparound at 256. For example, a previous stored byte of 200 and
                ' a current byte of 8 give 8 - 200 + 256 = 64, and 64 Xor key 1 is 65.
                x = aCodeTable(i) - Pre

                If x < 0 Then x += 256

                x = CByte(x) Xor aKey(c)
                Pre = aCodeTable(i)
                aCodeTable(i) = CByte(x)
                c += 1
                If c >= aKey.Length Then c = 0
            Next

            Return Text.Encoding.GetEncoding(1252).GetString(aCodeTable, 3, aCodeTable.Length - 3)
        Else
            ' With no known header, the whole array, including its first three bytes, is read as
            ' plain Windows-1252 text.
            Me.mv_CodeType = INI.CodeType.UnCoded
            Return Text.Encoding.GetEncoding(1252).GetString(aCodeTable)

        End If
    End Function

    Protected Overrides Function Encode(ByVal sContent As String, ByVal lCodec As CodeType) As Byte()
        Dim bTemp() As Byte
        Dim c As Integer
        Dim a() As Byte
        Dim l As Integer
        Dim lChar As Integer
        Dim b() As Byte
        Dim e As Integer
        Dim j As Integer
        Dim i As Integer
        Dim k() As Byte
        Dim o As Integer
        Dim n As Integer
        Dim x As Integer

        Select Case lCodec

            Case INI.CodeType.Code1
                ' The upper bound Length+2 gives three header bytes plus one byte per character.
                ' This holds because Windows-1252 maps each character to exactly one byte.
                ReDim bTemp(sContent.Length + 2)
                a = XDecode(Me.mv_bCodeKey)
                For l = 0 To a.GetUpperBound(0)
                    a(l) = CByte(a(l) Xor 127)
                Next
                Text.Encoding.GetEncoding(1252).GetBytes("C1" & vbNullChar, 0, 3, bTemp, 0)
                Text.Encoding.GetEncoding(1252).GetBytes(sContent, 0, sContent.Length, bTemp, 3)
                For l = 3 To bTemp.GetUpperBound(0)
                    bTemp(l) = CByte(bTemp(l) Xor a(c))
                    c += 1
                    If c >= a.Length Then c = 0
                Next

                Return bTemp

            Case INI.CodeType.Code2

                ReDim bTemp(sContent.Length + 2)

                b = XDecode(Me.mv_bCodeKey)

                For l = 0 To b.GetUpperBound(0)
                    b(l) = CByte(b(l) Xor 127)
                Next

                Text.Encoding.GetEncoding(1252).GetBytes("C2" & vbNullChar, 0, 3, bTemp, 0)
                Text.Encoding.GetEncoding(1252).GetBytes(sContent, 0, sContent.Length, bTemp, 3)

                For l = 3 To bTemp.GetUpperBound(0)

                    ' Adds the previous output byte j (0 at the start) after the XOR, so each
                    ' encoded byte depends on all the bytes before it.
                    lChar = (bTemp(l) Xor b(e)) + j

                    If lChar > 255 Then lChar -= 255

                    bTemp(l) = CByte(lChar)
                    j = lChar
                    e += 1
                    If e >= b.Length Then e = 0
                Next

                Return bTemp

            Case INI.CodeType.Code3

                ReDim bTemp(sContent.Length + 2)
                k = XDecode(Me.mv_bCodeKey)

                For i = 0 To k.GetUpperBound(0)
                    k(i) = CByte(k(i) Xor 127)
                Next

                Text.Encoding.GetEncoding(1252).GetBytes("C3" & vbNullChar, 0, 3, bTemp, 0)
                Text.Encoding.GetEncoding(1252).GetBytes(sContent, 0, sContent.Length, bTemp, 3)

                For i = 3 To bTemp.GetUpperBound(0)
                    ' For example, with plain byte 65, key byte 1 and previous output 200: 65 Xor
                    ' 1 = 64, plus 200 gives 264, wrapping to 8. That 8 becomes n for the next
                    ' byte.
                    x = (bTemp(i) Xor k(o)) + n
                    If x > 255 Then x -= 256
                    bTemp(i) = CByte(x)
                    n = x
                    o += 1
                    If o >= k.Length Then o = 0
                Next

                Return bTemp

            Case Else
                ' Any other codec writes plain bytes with no header, which Decode reads back as
                ' uncoded.
                Return Text.Encoding.GetEncoding(1252).GetBytes(sContent)
        End Select
    End Function

	Public WriteOnly Property CodeStr() As String
	  Set(Value As String)
			' Only strings longer than 8 characters are accepted, and they are stored in XEncode
			' form. Shorter values raise error -2147221498 through the error container and leave
			' the current key unchanged.
			If Value.Length > 8 Then
				Me.mv_bCodeKey = Me.XEncode(Value)
			Else
				Me.Error.Raise(-2147221498, FileBase._Resources(23), "File::CodeStr", Value)
			End If
	  End Set
	End Property

	Public WriteOnly Property Code() As Byte()
	  Set(Value As Byte())
			' The array is stored as given, without XEncode, yet Encode and Decode still pass it
			' through XDecode. Because the reference itself is kept, later changes the caller
			' makes to the array also change the key.
			If Value.Length > 8 Then
				Me.mv_bCodeKey = Value
			Else
				Me.Error.Raise(-2147221498, FileBase._Resources(23), "File::Code", Value)
			End If
	  End Set
	End Property

	Protected Overrides Function _InternLoad() As FileBase
		Dim s As String
	 	s = XCode(Test, Code1, Code2)
	  
		Dim m() As String = s.Split("!"c)
		' The rebuilt Key equals what TestKey expects, so the new File for the same path is
		' unlocked. Through the path constructor it also gets its own new error container.
		Return New File(Me.mv_sFile, New Key(m(0), m(1), m(2)))

	End Function

    Public Overrides Function Version() As String
        Return "7.00"
    End Function

#End Region

#Region "Overloads"

    Public Overloads Overrides Sub LoadFromMemory(ByVal aArray() As Byte)
        ' Loading raw bytes is ignored until the key has been accepted.
        If Not Me._Run Then Exit Sub
        MyBase.LoadFromMemory(aArray)
    End Sub

    Public Overloads Overrides Sub LoadFromMemory(ByVal sINIContent As String)
        MyBase.LoadFromMemory(sINIContent)
    End Sub

    Public Overrides Property FileName() As String
        Get
            Return MyBase.FileName
        End Get
        Set(ByVal Value As String)
            ' The getter always works, but the setter silently discards the value while _Run is
            ' False.
            If Not Me._Run Then Exit Property
            MyBase.FileName = Value
        End Set
    End Property

    Public Overloads Overrides Function Save(Optional ByVal bErrorMessage As Boolean = False) As Boolean
        ' Returns False without writing anything when the key was never accepted.
        If Not Me._Run Then Return False
        Return MyBase.Save(bErrorMessage)
    End Function

    Public Overloads Overrides Function SaveAs(ByVal sFile As String) As Boolean
        If Not Me._Run Then Return False
        Return MyBase.SaveAs(sFile)
    End Function

    Public Overloads Overrides Function SaveToMemory() As String
        ' Returns an empty string, not the content, when the key was never accepted.
        If Not Me._Run Then Return ""
        Return MyBase.SaveToMemory()
    End Function

#End Region

End Class

''' <summary>
''' Exception class.
''' </summary>
Public Class INISecurityException
	Inherits Exception

	''' <summary>
	''' Set only by the two constructors that take an ErrObject, and Nothing otherwise.
	''' </summary>
	Private _ErrObject As Microsoft.VisualBasic.ErrObject

	''' <summary>
	''' Standard constructor.
	''' </summary>
	Public Sub New()
		' The default message comes from the shared resource table entry for a security access
		' error.
		MyBase.New(FileBase.ResourceString(FileBase.ResourceIndex.ErrorSecurityBreakAccess))
	End Sub
	
	''' <summary>
	''' Message constructor.
	''' </summary>
	''' <param name="sMessage">Message</param>
	Public Sub New(sMessage As String)
		MyBase.New(sMessage)
	End Sub
	
	''' <summary>
	''' Container constructor.
	''' </summary>
	''' <param name="oErrObject">ErrObject Container</param>
	Public Sub New(oErrObject As Microsoft.VisualBasic.ErrObject)
		' The message is taken from the ErrObject's Description at construction time, so later
		' changes to the ErrObject do not change it.
		MyBase.New(oErrObject.Description)
		Me._ErrObject = oErrObject
	End Sub

	''' <summary>
	''' Message- and container-constructor.
	''' </summary>
	''' <param name="sMessage">Message</param>
	''' <param name="oErrObject">Container</param>
	Public Sub New(sMessage As String, oErrObject As Microsoft.VisualBasic.ErrObject)
		MyBase.New(sMessage)
		Me._ErrObject = oErrObject
	End Sub
	
	''' <summary>
	''' Inner exception constructor.
	''' </summary>
	''' <param name="sMessage">Message</param>
	''' <param name="innerException">Inner exception</param>
	Public Sub New(sMessage As String, innerException As System.Exception)
		MyBase.New(sMessage, innerException)
	End Sub
	
	''' <summary>
	''' ErrObjekt.
	''' </summary>
	''' <returns>VB ErrObject</returns>
	Public ReadOnly Property ErrObject() As Microsoft.VisualBasic.ErrObject
		Get
			Return Me._ErrObject
		End Get
	End Property

	''' <summary>
	''' Says if the Exception contains a VB ErrObject.
	''' </summary>
	''' <returns>Returns a Boolean.</returns>
	Public ReadOnly Property ContainsErrObject() As Boolean
		Get
			' True exactly when a non-Nothing ErrObject was passed to a constructor.
			If Me._ErrObject Is Nothing Then
				Return False
			Else
				Return True
			End If
		End Get
	End Property

End Class

End Namespace
