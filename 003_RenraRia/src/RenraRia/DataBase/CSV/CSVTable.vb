' Reads delimited text from a file path, a byte array or a stream into an in-memory list of
' records plus a field set, and writes it back out with Save. Each constructor sets the code page
' and calls one of two Load overloads, which skip a byte-order signature, decode the rest as text,
' pick the line break and hand the header line to ParseHeader and every later line to ParseLine.
' ParseLine converts each value and also sets the type of the nested CSVField objects as it goes,
' so the inferred types depend on which rows come first. _InternCodePageChange keeps Load's own
' code-page assignments from triggering the reload in OnCodePageChanged. Save writes an optional
' Separator line, the header names from RAWFieldDefinition and each non-deleted record through
' CSVField.Write.
#Region "Imports"

Imports System.IO
Imports System.Globalization
Imports System.Text

Imports RenraRia.DataBase

#End Region

Namespace RenraRia.DataBase.CSV

	''' <summary>
	''' All records live in _Records; the file on disk is only opened inside Load, Save, Create and
	''' CreateEmptyTable and is closed again before they return.
	''' </summary>
	Public Class CSVTable

		Inherits Table

		Implements IDisposable

#Region "Members"

		''' <summary>
		''' Source path and default save target. When it is empty, the file Load returns at once and
		''' Save asks for a name through OnGetFileNameForSaveTable.
		''' </summary>
		Protected _FileName As String
		Protected _Version As String = ""
		Protected _Records As List(Of CSVRecord) = New List(Of CSVRecord)()
		''' <summary>
		''' Set by the record add and set members and cleared by Save; OnCodePageChanged saves first
		''' when it is set.
		''' </summary>
		Protected _Dirty As Boolean
		''' <summary>
		''' Comma by default; ParseHeader replaces it from a Separator= or Version= line, or from
		''' the first candidate character it finds in a header that lacks the current separator.
		''' </summary>
		Protected _Separator As Char = ","c
		''' <summary>
		''' Set only when the loaded file began with a directive line, so that Save writes the
		''' Separator= line back.
		''' </summary>
		Protected _WriteSeperator As Boolean = False
		''' <summary>
		''' Character that toggles the in-text state in ParseLine; ParseHeader may switch it to an
		''' apostrophe.
		''' </summary>
		Protected _TextSeparator As Char = """"c
		''' <summary>
		''' True only while Load assigns the detected code page, so OnCodePageChanged ignores those
		''' assignments instead of reloading in the middle of a load.
		''' </summary>
		Private _InternCodePageChange As Boolean = False
		Protected _CanChangeStructure As Boolean = True
		Private _IsReadOnly As Boolean
		Private _Disposed As Boolean

#End Region

#Region "Constructor/Destructor/Dispose"

		''' <summary>
		''' Used by Clone, which fills in every member itself; sets code page 65001 and loads
		''' nothing.
		''' </summary>
		Private Sub New()
			_FieldSet.CodePage = 65001
		End Sub

#Region "File"

		''' <summary>
		''' Load(True) keeps the CodePage given here even when the file starts with a different
		''' byte-order signature; the signature bytes are still skipped for the first five signature
		''' cases in Load.
		''' </summary>
		Public Sub New(FileName As String, Optional ByVal CodePage As Integer = 65001)

			_FileName = FileName
			_FieldSet.CodePage = CodePage
			Load(True)

		End Sub

#End Region

#Region "Memory"

		''' <summary>
		''' A CodePage of 0 leaves the field set's code page untouched and lets the byte-order
		''' signature choose it. A positive value is applied first and then forced. A negative value
		''' is not applied but still forced.
		''' </summary>
		Public Sub New(ByVal Buffer As Byte(), Optional ByVal CodePage As Integer = 65001, Optional ByVal FileName As String = Nothing)

			_FileName = FileName

			If (CodePage > 0) Then

				_FieldSet.CodePage = CodePage

			End If

			' An empty or missing buffer gives a table with no fields and no records.
			If (Buffer Is Nothing OrElse Buffer.Length = 0) Then

				Return

			End If

			' A MemoryStream over the buffer is seekable and has a Length, which the stream Load
			' needs for Position and for sizing its read buffer.
			Using OpenStream As New System.IO.MemoryStream(Buffer)

				If (CodePage = 0) Then

					Load(OpenStream)

				Else

					Load(OpenStream, True)

				End If

				OpenStream.Close()

			End Using

		End Sub

#End Region

#Region "Stream"

		''' <summary>
		''' Loads a CSV file from a Stream
		''' </summary>
		''' <param name="Source">The Stream that contains the CSV data.</param>
		''' <param name="CodePage">The Code page of the DB.</param>
		''' <param name="FileName">This is optional.</param>
		''' <remarks></remarks>
		Public Sub New(ByVal Source As IO.Stream, Optional ByVal CodePage As Integer = 65001, Optional ByVal FileName As String = Nothing)

			_FileName = FileName

			If (CodePage > 0) Then

				_FieldSet.CodePage = CodePage

			End If

			' An unreadable source leaves the table empty, with no fields and no records.
			If (Source.CanRead = False) Then Return

			' We need to read from the Stream more than one time or maybe the system.text or another one read more byte over than it needs. So we load the Stream into memory and use that.
			Dim WorkStream As IO.Stream
			Dim CloseFlag As Boolean = False

			' A seekable source is used directly and rewound to 0, so reading starts at the first
			' byte whatever position the caller left it at.
			If (Source.CanSeek = True) Then

				' no need to read the Stream into memory

				WorkStream = Source

				WorkStream.Position = 0

			Else

				WorkStream = New System.IO.MemoryStream()

				Source.CopyTo(WorkStream)
				WorkStream.Flush()
				WorkStream.Position = 0
				' The caller's non-seekable source is closed once it has been copied; only the
				' memory copy is read from here on.
				Source.Close()

				CloseFlag = True

			End If

			Try

				If (CodePage = 0) Then

					Load(WorkStream)

				Else

					Load(WorkStream, True)

				End If

			Finally

				' Only the memory copy made above is closed here; a seekable source passed by the
				' caller stays open.
				If (CloseFlag = True) Then

					WorkStream.Close()
					WorkStream.Dispose()

				End If

			End Try

		End Sub

#End Region

		''' <summary>
		''' Pending edits are saved before the reload so they are not discarded. The reload decodes
		''' the file again with the new code page. For a table with no file name, Load returns early
		''' and the records in memory stay as they are.
		''' </summary>
		Protected Overrides Sub OnCodePageChanged(ByVal FieldSet As FieldSet, ByVal CodePage As Integer)

			If (_InternCodePageChange = True) Then Return
			If (_Dirty = True) Then Save()

			' Reload Table with the new CodePage.
			Load(True)

		End Sub

#End Region

#Region "Load / Save"

#Region "Load"

#Region "File"

		''' <summary>
		''' Clears the field set and records before reading, so a failed open or read leaves the
		''' table empty.
		''' </summary>
		Private Sub Load(Optional ByVal ForceCodePage As Boolean = False)

			If (String.IsNullOrWhiteSpace(_FileName) = True) Then Return

			_FieldSet.Clear()
			_Records.Clear()

			Using OpenFileStream As New FileStream(_FileName, FileMode.Open, FileAccess.Read)

				'' BOM (Byte Order Mark)
				Dim Head(0 To 3) As Byte
				Dim BOM As String
				Dim IndexR, IndexY As Integer
				Dim HeadText As String
				Dim Line() As String
				Dim Temp As Object()
				Dim VI As Long

				' Reads at most four bytes; for shorter files the remaining Head bytes stay 0.
				OpenFileStream.Read(Head, 0, CInt(Math.Min(4, OpenFileStream.Length)))

				' Parse the BOM
				BOM = Chr(Head(0)) & Chr(Head(1)) & Chr(Head(2)) & Chr(Head(3))

				' Check the BOM
				Try

					_InternCodePageChange = True

					' Select Case True takes the first case that matches, so the three-byte UTF-8
					' test must stay ahead of the two-byte tests.
					Select Case (True)

						Case BOM.Substring(0, 3) = Chr(239) & Chr(187) & Chr(191) ' UTF-8

							' With ForceCodePage True the caller's code page is kept, but the
							' signature bytes are still skipped in this and the next four cases.
							If (ForceCodePage = False) Then

								_FieldSet.CodePage = 65001

							End If

							OpenFileStream.Position = 3

						Case BOM.Substring(0, 2) = Chr(254) & Chr(255) ' UTF-16, big-endian

							If (ForceCodePage = False) Then

								_FieldSet.CodePage = 1201

							End If

							OpenFileStream.Position = 2

						Case BOM.Substring(0, 2) = Chr(255) & Chr(254) ' UTF16-LE

							If (ForceCodePage = False) Then

								_FieldSet.CodePage = 1200

							End If

							OpenFileStream.Position = 2

						Case BOM = String.Empty & Chr(254) & Chr(255) ' UTF-32, big-endian

							If (ForceCodePage = False) Then

								_FieldSet.CodePage = 12001

							End If

							OpenFileStream.Position = 4

						Case BOM = Chr(255) & Chr(254) & String.Empty ' UTF-32, little-endian

							If (ForceCodePage = False) Then

								_FieldSet.CodePage = 12001

							End If

							OpenFileStream.Position = 4

						Case BOM.Substring(0, 3) = "(" & Chr(239) & Chr(187) ' UTF-7

							' In the UTF-7 case the fourth byte decides: only the listed values
							' count as a signature and skip four bytes; any other value restarts
							' decoding at byte 0.
							Select Case (Head(3))
								Case &H2B, &H2F, &H38, &H39
									If (ForceCodePage = False) Then

										_FieldSet.CodePage = 65000

									End If

									OpenFileStream.Position = 4

								Case Else
									OpenFileStream.Position = 0

							End Select

						' In this case and the four after it, an unforced load sets the code page
						' shown and skips the signature bytes. A forced load restarts at byte 0,
						' so those bytes are decoded as text.
						Case BOM.Substring(0, 3) = Chr(247) & "f" & Chr(243)

							If (ForceCodePage = False) Then

								_FieldSet.CodePage = 65000
								OpenFileStream.Position = 3

							Else

								OpenFileStream.Position = 0

							End If

						Case BOM = Chr(221) & "p" & Chr(246) & "s"

							If (ForceCodePage = False) Then

								_FieldSet.CodePage = 65001
								OpenFileStream.Position = 4

							Else

								OpenFileStream.Position = 0

							End If

						Case BOM.Substring(0, 3) = Chr(15) & Chr(254) & Chr(255)

							If (ForceCodePage = False) Then

								_FieldSet.CodePage = 65001
								OpenFileStream.Position = 3

							Else

								OpenFileStream.Position = 0

							End If

						Case BOM.Substring(0, 3) = Chr(251) & Chr(238) & Chr(40)

							If (ForceCodePage = False) Then

								_FieldSet.CodePage = 65001

								' A fourth byte of &HFF belongs to this signature, so four bytes
								' are skipped instead of three.
								If (Head(3) = &HFF) Then
									OpenFileStream.Position = 4
								Else
									OpenFileStream.Position = 3
								End If

							Else

								OpenFileStream.Position = 0

							End If

						Case BOM = Chr(132) & "0" & Chr(149) & "2"

							If (ForceCodePage = False) Then

								_FieldSet.CodePage = 65001
								OpenFileStream.Position = 4

							Else

								OpenFileStream.Position = 0

							End If

						' No signature found: decoding starts at byte 0 with the code page already
						' set.
						Case Else
							OpenFileStream.Position = 0

					End Select

				Finally
					' Runs even if a code-page assignment throws, so later code-page changes still
					' trigger a reload.
					_InternCodePageChange = False
				End Try

				' For a disk file this branch runs, reading everything after the signature in one
				' call; a 1000-byte file with a three-byte UTF-8 signature gives a 997-byte
				' buffer.
				If (OpenFileStream.CanSeek = True) Then

					' Read from BOMLength until EOF
					Dim Buffer(0 To CInt(OpenFileStream.Length - OpenFileStream.Position) - 1) As Byte

					OpenFileStream.Read(Buffer, 0, Buffer.Length)

					HeadText = _FieldSet.TextEncoding.GetString(Buffer)

					Buffer = Nothing

				Else

					' Fallback copies the stream in 1024-byte chunks and stops at the first read
					' that returns fewer bytes.
					Dim BufferSize As Integer = 1024
					Dim Buffer(0 To BufferSize - 1) As Byte
					Dim ReadCount As Integer = 0

					Using MemStream As New System.IO.MemoryStream()

						Do
							ReadCount = OpenFileStream.Read(Buffer, 0, BufferSize)
							MemStream.Write(Buffer, 0, ReadCount)
						Loop Until ReadCount < BufferSize

						MemStream.Flush()
						HeadText = _FieldSet.TextEncoding.GetString(MemStream.ToArray)

					End Using

				End If

				OpenFileStream.Close()

				' The line break defaults to LF. It becomes CRLF only when the first CR is
				' followed by LF. If that CR is the last character, the index lookup throws, the
				' empty Catch swallows it, and LF stays.
				BOM = vbLf

				IndexR = HeadText.IndexOf(ControlChars.Cr)

				Try

					Select Case True

						Case IndexR >= 0

							If (HeadText(IndexR + 1) = ChrW(10)) Then

								BOM = vbCrLf

							End If

						Case HeadText.IndexOf(ControlChars.Lf) >= 0

							BOM = vbLf

					End Select

				Catch
				End Try

				' StringSplitOptions.None keeps empty lines; ParseLine later returns Nothing for
				' them, so they add no record.
				Line = HeadText.Split({BOM}, StringSplitOptions.None)
				HeadText = Nothing

				HeadText = Line(0)

				' A first line starting with Version= or Separator= is a directive. When
				' ParseHeader accepts it and more lines exist, the second line holds the field
				' names and IndexY points at it.
				If (HeadText.StartsWith("Version=", StringComparison.OrdinalIgnoreCase) = True OrElse HeadText.StartsWith("Separator=", StringComparison.OrdinalIgnoreCase) = True) Then

					If (ParseHeader(HeadText) = True AndAlso Line.Length > 1) Then

						IndexY += 1
						HeadText = Line(IndexY)

						If (ParseHeader(HeadText) = False) Then Return

					End If

				ElseIf (ParseHeader(HeadText) = False) Then

					Return

				End If

				' IndexY now indexes the first data line: 1 without a directive, 2 with one.
				IndexY += 1
				' VI counts only lines that produced a record. With lines header, "a", "" and "b",
				' the records get positions 0 and 1.
				VI = 0

				' Store all data
				For IndexR = IndexY To Line.Length - 1

					HeadText = Line(IndexR)

					Temp = ParseLine(HeadText)

					If (Temp IsNot Nothing) Then _Records.Add(New CSVRecord(_FieldSet, Temp, VI)) : VI += 1

				Next

				' Runs only after every line is parsed, because ParseLine may still change field
				' types while later lines are read.
				For IndexY = 0 To _Records.Count - 1

					_Records(IndexY).ValidateValues()

				Next

			End Using

		End Sub

#End Region

#Region "Stream"

		''' <summary>
		''' Same steps as the file Load, but on a stream the caller owns. The stream must support
		''' Length and Position, and it is not closed here.
		''' </summary>
		Private Sub Load(Source As Stream, Optional ByVal ForceCodePage As Boolean = False)

			If (Source Is Nothing) Then Return

			_FieldSet.Clear()
			_Records.Clear()

			'' BOM (Byte Order Mark)
			Dim Head(0 To 3) As Byte
			Dim BOM As String
			Dim IndexR, IndexY As Integer
			Dim HeadText As String
			Dim Line() As String
			Dim Temp As Object()
			Dim VI As Long

			Source.Read(Head, 0, CInt(Math.Min(4, Source.Length)))

			' Parse the BOM
			BOM = Chr(Head(0)) & Chr(Head(1)) & Chr(Head(2)) & Chr(Head(3))

			' Check the BOM
			Try

				_InternCodePageChange = True

				Select Case True

					Case BOM.Substring(0, 3) = Chr(239) & Chr(187) & Chr(191) ' UTF-8

						If (ForceCodePage = False) Then

							_FieldSet.CodePage = 65001

						End If

						Source.Position = 3

					Case BOM.Substring(0, 2) = Chr(254) & Chr(255) ' UTF-16, big-endian

						If (ForceCodePage = False) Then

							_FieldSet.CodePage = 1201

						End If

						Source.Position = 2

					Case BOM.Substring(0, 2) = Chr(255) & Chr(254) ' UTF16-LE

						If (ForceCodePage = False) Then

							_FieldSet.CodePage = 1200

						End If

						Source.Position = 2

					Case BOM = String.Empty & Chr(254) & Chr(255) ' UTF-32, big-endian

						If (ForceCodePage = False) Then

							_FieldSet.CodePage = 12001

						End If

						Source.Position = 4

					Case BOM = Chr(255) & Chr(254) & String.Empty ' UTF-32, little-endian

						If (ForceCodePage = False) Then

							_FieldSet.CodePage = 12001

						End If

						Source.Position = 4

					Case BOM.Substring(0, 3) = "(" & Chr(239) & Chr(187) ' UTF-7

						Select Case (Head(3))
							Case &H2B, &H2F, &H38, &H39
								If (ForceCodePage = False) Then

									_FieldSet.CodePage = 65000

								End If

								Source.Position = 4

							Case Else
								Source.Position = 0

						End Select

					Case BOM.Substring(0, 3) = Chr(247) & "f" & Chr(243)

						If (ForceCodePage = False) Then

							_FieldSet.CodePage = 65000
							Source.Position = 3

						Else

							Source.Position = 0

						End If

					Case BOM = Chr(221) & "p" & Chr(246) & "s"

						If (ForceCodePage = False) Then

							_FieldSet.CodePage = 65001
							Source.Position = 4

						Else

							Source.Position = 0

						End If

					Case BOM.Substring(0, 3) = Chr(15) & Chr(254) & Chr(255)

						If (ForceCodePage = False) Then

							_FieldSet.CodePage = 65001
							Source.Position = 3

						Else

							Source.Position = 0

						End If

					Case BOM.Substring(0, 3) = Chr(251) & Chr(238) & Chr(40)

						If (ForceCodePage = False) Then

							_FieldSet.CodePage = 65001

							If (Head(3) = &HFF) Then
								Source.Position = 4
							Else
								Source.Position = 3
							End If

						Else

							Source.Position = 0

						End If

					Case BOM = Chr(132) & "0" & Chr(149) & "2"

						If (ForceCodePage = False) Then

							_FieldSet.CodePage = 65001
							Source.Position = 4

						Else

							Source.Position = 0

						End If

					Case Else
						Source.Position = 0

				End Select

			Finally
				_InternCodePageChange = False
			End Try

			' Read from BOMLength until EOF
			Dim Buffer(0 To CInt(Source.Length - Source.Position) - 1) As Byte

			Source.Read(Buffer, 0, Buffer.Length)

			HeadText = _FieldSet.TextEncoding.GetString(Buffer)

			Buffer = Nothing

			BOM = vbLf

			IndexR = HeadText.IndexOf(ControlChars.Cr)

			Try

				Select Case True

					Case IndexR >= 0

						If (HeadText(IndexR + 1) = ChrW(10)) Then

							BOM = vbCrLf

						End If

					Case HeadText.IndexOf(ControlChars.Lf) >= 0

						BOM = vbLf

				End Select

			Catch
			End Try

			Line = HeadText.Split({BOM}, StringSplitOptions.None)
			HeadText = Nothing

			HeadText = Line(0)

			If (HeadText.StartsWith("Version=", StringComparison.OrdinalIgnoreCase) = True OrElse HeadText.StartsWith("Separator=", StringComparison.OrdinalIgnoreCase) = True) Then

				If (ParseHeader(HeadText) = True AndAlso Line.Length > 1) Then

					IndexY += 1
					HeadText = Line(IndexY)

					If (ParseHeader(HeadText) = False) Then Return

				End If

			ElseIf (ParseHeader(HeadText) = False) Then

				Return

			End If

			IndexY += 1
			VI = 0

			' Store all data
			For IndexR = IndexY To Line.Length - 1

				HeadText = Line(IndexR)

				Temp = ParseLine(HeadText)

				If (Temp IsNot Nothing) Then _Records.Add(New CSVRecord(_FieldSet, Temp, VI)) : VI += 1

			Next

			For IndexY = 0 To _Records.Count - 1

				_Records(IndexY).ValidateValues()

			Next

			' Drops the line array and forces a collection so that the decoded text and the line
			' strings can be reclaimed right after a large load.
			Line = Nothing

			GC.Collect()

		End Sub

#End Region

#End Region

#Region "Parse"

		Private Function ParseHeader(ByVal Text As String) As Boolean

			Static Marker As String = vbCr & "ĸȮ̡"

			Dim Names() As String
			Dim InText As Boolean
			Dim Field As CSVField

			' Directive lines take the text after the first '=', trimmed of spaces, tabs and
			' quotes, and use its first character as the separator. For example, Separator=";"
			' gives ';'. No fields are created from this line.
			If ((Text.StartsWith("Version=", StringComparison.OrdinalIgnoreCase) = True AndAlso Text.Contains("<") = True) OrElse Text.StartsWith("Separator=", StringComparison.OrdinalIgnoreCase) = True) Then

				Text = Text.Split("="c)(1).Trim(" "c, ControlChars.Tab, """"c)

				If (Text.Length >= 1) Then _Separator = Text(0)

				_WriteSeperator = True

				Return True

			End If

			' Separator sniffing runs only when the header lacks the current separator. A quote or
			' apostrophe toggles the in-text state and becomes the text separator. The first
			' comma, semicolon, tab, '#', '|' or space outside quotes becomes the separator. A
			' digit sets the in-text state, so candidates after it are skipped until a quote
			' toggles the state back.
			If (Text.Contains(_Separator) = False) Then

				InText = False

				For II As Integer = 0 To Text.Length - 1

					Select Case Text(II)

						Case """"c, "'"c
							InText = Not InText
							_TextSeparator = Text(II)

						Case ","c, ";"c, ControlChars.Tab, "#"c, "|"c, " "c
							If (InText = False) Then

								_Separator = Text(II)
								Exit For

							End If

						Case "0"c To "9"c
							If (InText = False) Then InText = True

					End Select

				Next

			End If

			' Each name is trimmed of quotes and spaces and becomes a field with no type and
			' length -1. The CSVField constructor throws DataBaseException for an empty name, so a
			' header such as "a,,b" stops the load with an exception.
			Names = Text.Split(_Separator)

			For JJ As Integer = 0 To Names.GetUpperBound(0)

				Field = New CSVField(Names(JJ).Trim(""""c, " "c), Nothing, _FieldSet, -1)
				_FieldSet.Add(Field)

			Next

			Return True

		End Function

		''' <summary>
		''' Returns Nothing for an empty line, which Load uses to skip it; otherwise returns one
		''' value per field.
		''' </summary>
		Private Function ParseLine(ByVal Text As String) As Object()

			If (String.IsNullOrEmpty(Text) = True) Then Return Nothing

			Dim InText As Boolean = False
			Dim Count As Integer
			Dim LastIndex As Integer
			Dim Field As CSVField
			Dim Value As String
			Dim TextValue As String
			Dim DotIndex, CommaIndex As Integer
			Dim DecValue As Decimal

			LastIndex = -1

			' Parts has exactly one slot per header field. Extra columns are dropped, and columns
			' missing from a short line stay Nothing.
			Dim Parts(0 To _FieldSet.Count - 1) As String

			Count = 0

			' A separator inside text separators does not split. With three fields, 1,"a,b",3
			' splits after the 1 and after the closing quote, leaving "a,b" whole in the middle
			' slot.
			For II As Integer = 0 To Text.Length - 1

				Select Case Text(II)

					Case _TextSeparator
						InText = Not InText

					Case _Separator
						If (InText = False) Then

							Parts(Count) = Text.Substring(LastIndex + 1, II - (LastIndex + 1))
							LastIndex = II
							Count += 1

							' Stops as soon as every slot is filled. With two fields, x,y,z gives
							' x and y, and the remainder ,z is discarded, because Count now equals
							' Parts.Length and the tail step below is skipped.
							If (Count >= _FieldSet.Count) Then Exit For

						End If

				End Select

			Next

			' Fills the slot after the last separator: the rest of the line, or "" when the line
			' ends with a separator.
			If (Count < Parts.Length) Then

				If (Text.EndsWith(_Separator) = True) Then

					Parts(Count) = ""

				Else

					Parts(Count) = Text.Substring(LastIndex + 1)

				End If

			End If

			Dim Values(0 To Parts.GetUpperBound(0)) As Object

			For JJ As Integer = 0 To Parts.GetUpperBound(0)

				Field = DirectCast(_FieldSet(JJ), CSVField)
				Value = Parts(JJ)

				Select Case True

					' In Visual Basic a string compared with = Nothing is also true when it is
					' empty, so empty cells keep a Nothing value and leave the field type
					' unchanged.
					Case Parts(JJ) = Nothing

					' Strips the opening quote, a closing quote if present, and doubled quotes.
					' "say ""hi""" becomes say "hi". An untyped field becomes String.
					Case Value.StartsWith("""")

						If (Field.ValueType() Is Nothing) Then Field.SetType(GetType(String))

						TextValue = Value.Substring(1)

						If (TextValue.EndsWith("""") = True) Then TextValue = TextValue.Substring(0, TextValue.Length - 1)
						If (TextValue.Contains("""""") = True) Then TextValue = TextValue.Replace("""""", """")

						Values(JJ) = TextValue

					' Once a field is String, later raw values are kept as text without any
					' conversion.
					Case Field.ValueType() = GetType(String)

						Values(JJ) = Value.ToString()

					' For an untyped field, a value whose date part is the minimum date, such as
					' 12:30, makes the field TimeSpan (length 5 for up to five characters) and
					' stores only the time of day. Any other date makes it DateTime, with length
					' 10 when it has at most ten characters, or when it has no ';' and at most two
					' dots.
					Case IsDate(Value.ToString())

						Values(JJ) = CDate(Value.ToString())

						If (_FieldSet(JJ).ValueType() Is Nothing) Then

							Dim DateValue As DateTime = DirectCast(Values(JJ), DateTime)

							If (DateTime.Compare(DateValue.Date, DateTime.MinValue) = 0) Then

								Field.SetType(GetType(TimeSpan))

								If (Parts(JJ).Length <= 5) Then Field.SetLength(5)

								Values(JJ) = DateValue.TimeOfDay

							Else

								Field.SetType(GetType(DateTime))

								Dim DateText As String = Parts(JJ)

								If (DateText.ToString().Length <= 10) Then

									Field.SetLength(10)

								ElseIf (DateText.ToString().Contains(";") = False AndAlso CountChar(DateText.ToString(), "."c) <= 2) Then

									Field.SetLength(10)

								End If

								DateText = Nothing

							End If

						ElseIf (_FieldSet(JJ).ValueType() = GetType(TimeSpan)) Then

							' A field already typed TimeSpan keeps only the time of day from each
							' later date.
							Values(JJ) = DirectCast(Values(JJ), DateTime).TimeOfDay

						End If

					' Besides values with two fixed prefixes, this case takes text that IsNumeric
					' accepts, that contains '/' or '-', and that does not start with '1' followed
					' by more characters.
					Case (Value.StartsWith("2į") AndAlso IsNumeric(Value.ToString())), (Value.StartsWith("2ĭ") AndAlso IsNumeric(Value.ToString())), (Not (Value.StartsWith("1") AndAlso Value.Length > 1) AndAlso IsNumeric(Value.ToString()) AndAlso (Value.Contains("/") OrElse Value.Contains("-")))

						' A field typed by earlier rows that also carries a FormatProvider is
						' parsed again with that provider; a value the provider cannot parse as
						' Decimal keeps its raw text.
						If (Field.ValueType() IsNot Nothing AndAlso Field.ValueType() <> GetType(Integer) AndAlso Field.ValueType() <> GetType(Long) AndAlso Field.FormatProvider IsNot Nothing) Then

							Select Case Field.ValueType()

								Case GetType(Integer)
									Try
										Values(JJ) = CInt(Value.ToString())
									Catch ex As OverflowException
										Field.SetType(GetType(Long))
										Values(JJ) = CLng(Value.ToString())
									End Try

								Case GetType(Long)
									Try
										Values(JJ) = CLng(Value.ToString())
									Catch ex As OverflowException
										Values(JJ) = Nothing
									End Try

								Case GetType(Decimal)
									Try
										If (Decimal.TryParse(Value.ToString(), NumberStyles.AllowDecimalPoint Or NumberStyles.AllowThousands, Field.FormatProvider, DecValue) = True) Then
											Values(JJ) = DecValue
										Else
											Values(JJ) = Parts(JJ)
										End If
									Catch ex As OverflowException
										Values(JJ) = Nothing
									End Try

							End Select

						Else

							' Otherwise an untyped, Integer or Long field is promoted to Decimal,
							' and one of two fixed cultures is chosen from the separators in the
							' value. The culture that first parses a value is stored as
							' FormatProvider, so later rows take the branch above and Write
							' formats output with it.
							If (_FieldSet(JJ).ValueType() Is Nothing OrElse _FieldSet(JJ).ValueType() = GetType(Integer) OrElse Field.ValueType() = GetType(Long)) Then

								CType(_FieldSet(JJ), CSVField).SetType(GetType(Decimal))

							End If

							' A value holding both '/' and '-' is routed by whether its first '.'
							' comes before its first ','.
							If (Value.Contains("/") AndAlso Value.Contains("-")) Then

								DotIndex = Value.IndexOf("."c)
								CommaIndex = Value.IndexOf(","c)

								If (DotIndex < CommaIndex) Then

									If (Decimal.TryParse(Value.ToString(), NumberStyles.AllowDecimalPoint Or NumberStyles.AllowThousands, New CultureInfo("ašȮ͆ф"), DecValue) = True) Then
										Values(JJ) = DecValue
										If (Field.FormatProvider Is Nothing) Then Field.FormatProvider = New CultureInfo("ašȮ͆ф")
									Else
										Values(JJ) = Value.ToString()
									End If

								Else

									If (Decimal.TryParse(Value.ToString(), NumberStyles.AllowDecimalPoint Or NumberStyles.AllowThousands, New CultureInfo("`ŪȮ͗ђ"), DecValue) = True) Then
										Values(JJ) = DecValue
										If (Field.FormatProvider Is Nothing) Then Field.FormatProvider = New CultureInfo("`ŪȮ͗ђ")
									Else
										Values(JJ) = Value.ToString()
									End If

								End If

							ElseIf (CountChar(Value.ToString(), "."c) > 1) Then

								If (Decimal.TryParse(Value.ToString(), NumberStyles.AllowDecimalPoint Or NumberStyles.AllowThousands, New CultureInfo("ašȮ͆ф"), DecValue) = True) Then
									Values(JJ) = DecValue
									If (Field.FormatProvider Is Nothing) Then Field.FormatProvider = New CultureInfo("ašȮ͆ф")
								Else
									Values(JJ) = Value.ToString()
								End If

							ElseIf (CountChar(Value.ToString(), ","c) > 1) Then

								If (Decimal.TryParse(Value.ToString(), NumberStyles.AllowDecimalPoint Or NumberStyles.AllowThousands, New CultureInfo("`ŪȮ͗ђ"), DecValue) = True) Then
									Values(JJ) = DecValue
									If (Field.FormatProvider Is Nothing) Then Field.FormatProvider = New CultureInfo("`ŪȮ͗ђ")
								Else
									Values(JJ) = Value.ToString()
								End If

							Else

								If (Decimal.TryParse(Value.ToString().Replace(","c, "."c), NumberStyles.AllowDecimalPoint Or NumberStyles.AllowThousands, New CultureInfo("`ŪȮ͗ђ"), DecValue) = True) Then
									Values(JJ) = DecValue
									If (Field.FormatProvider Is Nothing) Then Field.FormatProvider = New CultureInfo("`ŪȮ͗ђ")
								Else
									Values(JJ) = Value.ToString()
								End If

							End If

						End If

					' Any text that starts with '1', has more characters and reached this point
					' makes the field String, even when it already had another type. For example,
					' 12 is stored as the text 12.
					Case Value.StartsWith("1") AndAlso Value.Length > 1

						If (Field.ValueType() <> GetType(String)) Then Field.SetType(GetType(String))

						Values(JJ) = Value.ToString()

					' An untyped field becomes Integer. An Integer overflow switches the field to
					' Long and parses again: 3000000000 fails CInt and is stored as a Long. A Long
					' or Decimal overflow stores Nothing. Field types not listed here also leave
					' the value Nothing.
					Case IsNumeric(Value.ToString())

						If (Field.ValueType() Is Nothing) Then Field.SetType(GetType(Integer))

						Select Case _FieldSet(JJ).ValueType()

							Case GetType(Integer)
								Try
									Values(JJ) = CInt(Value.ToString())
								Catch ex As OverflowException
									Field.SetType(GetType(Long))
									Values(JJ) = CLng(Value.ToString())
								End Try

							Case GetType(Long)
								Try
									Values(JJ) = CLng(Value.ToString())
								Catch ex As OverflowException
									Values(JJ) = Nothing
								End Try

							Case GetType(Decimal)
								Try
									Values(JJ) = CDec(Value.ToString())
								Catch ex As OverflowException
									Values(JJ) = Nothing
								End Try

						End Select

					' The lowercased text is compared with fixed words: the first pair gives True
					' and, for an untyped field, the Boolean type. Any other text becomes String
					' for an untyped field.
					Case Else

						Select Case Value.ToString().ToLower()

							Case "sŢɪͳ", "pűɷͤ"
								If (Field.ValueType() Is Nothing) Then Field.SetType(GetType(Boolean))
								Values(JJ) = True

							Case "", ""
								If (Field.ValueType() Is Nothing) Then Field.SetType(GetType(Boolean))
								Values(JJ) = False

							Case Else
								If (Field.ValueType() Is Nothing) Then Field.SetType(GetType(String))
								Values(JJ) = Value.ToString()

						End Select

				End Select

				Value = Nothing

			Next

			Return Values

		End Function

		''' <summary>
		''' Counts occurrences of one character; ParseLine uses it to choose a culture by the number
		''' of dots or commas and to set the date length.
		''' </summary>
		Private Shared Function CountChar(ByVal Text As String, ByVal Character As Char) As Integer

			Dim Count As Integer = 0

			For II As Integer = 0 To Text.Length - 1

				If (Text(II) = Character) Then Count = Count + 1

			Next

			Return Count

		End Function

#End Region

#End Region

#Region "Methods"

#Region "Save"

		Public Function Version() As String

			Return _Version

		End Function

		''' <summary>
		''' The copy gets its own field set, cloned from this one with the new owner, and a clone of
		''' every record, deleted ones included. It shares _DataBase with this table.
		''' </summary>
		Public Overrides Function Clone() As Table

			Dim CSV = New CSVTable()

			CSV._FileName = _FileName
			CSV._FieldSet = _FieldSet.Clone(Me)

			For II = 0 To _Records.Count - 1

				CSV._Records.Add(_Records(II).Clone)

			Next

			CSV._Version = _Version
			CSV._Dirty = _Dirty
			CSV._DataBase = _DataBase
			CSV._CanChangeStructure = _CanChangeStructure

			Return CSV

		End Function

#Region "File"

		''' <summary>
		''' Saves the DB to a file.
		''' </summary>
		''' <param name="File">(Optional) File path for saving the DB. If <paramref name="File" /> is nothing or empty and the table loaded on start then the table will be saved to the same file. If both empty then a SaveDialog shown to get the file path from the user. In this case the Cancel property of the <paramref name="e" /> parameter describes whether the user canceled the operation or not.</param>
		''' <param name="ActionHandler">If some exception happened during the save process then in this variable pass back a reference to the exception.</param>
		''' <returns>Boolean describes whether the saving was successful or not. If <paramref name="e" /> is not nothing and the Cancel property is true then the return value represents the user canceled operation. In this case the return value is false.</returns>
		''' <remarks></remarks>
		Public Function Save(Optional ByVal File As String = Nothing, Optional ByRef [ActionHandler] As Exception = Nothing) As Boolean

			Dim FN As String = File
			Dim WasNew As Boolean = False

			Try

#Region "Check file name"

				' Check file name
				If (String.IsNullOrEmpty(FN) = True) Then

					FN = _FileName

				End If

				' If File empty then ask for the file name
				If (String.IsNullOrEmpty(FN) = True) Then

					Dim e As New TableSaveEventArgs(Me, TableSaveEventArgs.TypeAction.GetFile)

					OnGetFileNameForSaveTable(Me, e)

					' A cancelled event returns False and leaves ActionHandler unchanged, so
					' callers tell a cancel from a failure by checking it.
					If (e.Cancel = True) Then Return False

					FN = e.Name
					WasNew = True

				Else

					' Check file name
					If (String.IsNullOrEmpty(IO.Path.GetDirectoryName(FN)) = True) Then

						Dim e As New TableSaveEventArgs(Me, TableSaveEventArgs.TypeAction.GetFolder)

						OnGetDirectoryForSaveTable(Me, e)

						If (e.Cancel = True) Then Return False

						FN = e.Name

					End If

				End If

				' The overwrite question is skipped for a name supplied by the GetFile event;
				' answering No returns False without writing anything.
				If (WasNew = False AndAlso IO.File.Exists(FN) = True) Then

					Dim Result As MsgBoxResult = MsgBox("" & FN, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "")

					If (Result = MsgBoxResult.No) Then Return False

				End If

#End Region

				' FileMode.Create truncates an existing file, so a failure while writing records
				' leaves a partly written file.
				Using FS As New System.IO.FileStream(FN, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.None)

					' The StreamWriter writes the encoding's preamble, if it has one, at the start
					' of the file; for the standard encodings Load's signature check recognises it
					' the next time the file is read.
					Using SW As New System.IO.StreamWriter(FS, System.Text.Encoding.GetEncoding(_FieldSet.CodePage))

						If (_WriteSeperator = True) Then

							SW.WriteLine("Separator=" & _Separator)

						End If

						' Def holds the header names first and is then reused for the cells of
						' each row.
						Dim Def As String() = New String(0 To _FieldSet.Count - 1) {}

						For j As Integer = 0 To Def.GetUpperBound(0)

							Def(j) = DirectCast(_FieldSet(j), CSVField).RAWFieldDefinition()

						Next

						SW.WriteLine(String.Join(_Separator, Def))

						Dim Field As CSVField() = New CSVField(0 To _FieldSet.Count - 1) {}

						For j As Integer = 0 To Field.GetUpperBound(0)

							Field(j) = DirectCast(_FieldSet(j), CSVField)

						Next

						For j As Integer = 0 To _Records.Count - 1

							With _Records(j)

								' Dirty is cleared before the deleted check, so deleted records
								' are also marked clean. They are left out of the file but stay in
								' _Records.
								.Dirty = False

								If (.IsDeleted = True) Then Continue For

								For k As Integer = 0 To _FieldSet.Count - 1

									' String cells come out quoted with inner quotes doubled, and
									' Nothing comes out as an empty cell, which ParseLine reads
									' back as Nothing.
									Def(k) = Field(k).Write(.Value(k))

								Next

								SW.WriteLine(String.Join(_Separator, Def))

							End With

						Next

						SW.Close()

					End Using

					FS.Close()

				End Using

				' Reached only after both writers closed without an exception.
				_Dirty = False

			Catch ex As Exception
				[ActionHandler] = ex
				Return False
			End Try

			Return True

		End Function

#End Region

#End Region

#Region "Create"

#Region "File"

		''' <summary>
		''' Writes a header-only table. With StorePointer the bytes go to memory and come back
		''' through MemStreamReference, and no file is created. The Separator= line is written only
		''' for a separator other than comma. A CodePage of 0 asks Encoding.GetEncoding for the
		''' platform default.
		''' </summary>
		Public Shared Sub Create(File As String, Fields As CSVField(), Optional ByVal Separator As Char = ","c, Optional ByVal CodePage As Integer = 0, Optional ByVal StorePointer As Boolean = False, Optional ByRef MemStreamReference As Byte() = Nothing)

			' Create the DB.
			If (System.IO.File.Exists(File) = True) Then

				Throw New DataBaseException("" & File, DataBaseException.ExceptionType.Table_AlreadyExists, GetType(CSVTable), "" & File & "", "")

			End If

			Dim Stream As System.IO.Stream

			If (StorePointer = True) Then

				Stream = New System.IO.MemoryStream()

			Else

				Try

					' CreateNew fails if the file appeared after the existence check; that failure
					' is rethrown as a DataBaseException holding the original exception.
					Stream = New FileStream(File, FileMode.CreateNew, FileAccess.ReadWrite, FileShare.Read, 4096)

				Catch ex As Exception
					Throw New DataBaseException("File: " & ex.Message & " " & File, DataBaseException.ExceptionType.Table_AlreadyExists, GetType(CSVTable), "" & File & " - " & ex.Message, "", ex)
				End Try

			End If

			Using FS As New StreamWriter(Stream, Text.Encoding.GetEncoding(CodePage))

				If (Separator <> ","c) Then

					FS.WriteLine("Separator=" & Separator)

				End If

				Dim Def As String() = New String(0 To Fields.GetUpperBound(0)) {}

				For j As Integer = 0 To Def.GetUpperBound(0)

					Def(j) = Fields(j).RAWFieldDefinition()

				Next

				FS.WriteLine(String.Join(Separator, Def))
				FS.Flush()
				Stream.Flush()

				If (StorePointer = True) Then

					' Taken after both flushes, so the array holds the optional separator line and
					' the header.
					MemStreamReference = DirectCast(Stream, System.IO.MemoryStream).ToArray

				End If

				FS.Close()

			End Using

			' Disposing the StreamWriter already closes the stream; the extra Close and Dispose
			' are wrapped so that a repeat call cannot throw.
			Try
				Stream.Close()
			Catch ex As Exception

			End Try

			Try
				Stream.Dispose()
			Catch ex As Exception

			End Try

		End Sub

		''' <summary>
		''' Creates NewName.csv in the folder of this table's file, with clones of its fields, its
		''' separator and its code page; records are not copied. Returns False when the target
		''' exists or Create throws.
		''' </summary>
		Public Overrides Function CreateEmptyTable(ByVal NewName As String) As Boolean

			Dim FN As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(_FileName), NewName & ".csv")

			If (System.IO.File.Exists(FN) = True) Then

				Return False

			End If

			Try

				Dim Fields As New List(Of CSVField)()

				For Each Field As CSVField In _FieldSet

					Fields.Add(Field.Clone)

				Next

				Create(FN, Fields.ToArray(), _Separator, _FieldSet.CodePage)

			Catch ex As Exception

				Return False

			End Try

			Return True

		End Function

#End Region

#End Region

#Region "Shared"

#Region "Validate"

		''' <summary>
		''' Checks the given Name whether follow the DSDb naming rules or not.
		''' </summary>
		''' <param name="Name">The name to check.</param>
		''' <returns>Bolean value represents whether the Name follow the DSDb naming rules or not.</returns>
		''' <remarks></remarks>
		Public Shared Function TestName(ByVal Name As String) As Boolean

			' Accepts letters A to Z, digits, underscore, space, dot and the six umlaut letters;
			' empty, null or whitespace-only names fail. CheckFieldName differs: it allows a quote
			' but not an underscore, so a name accepted by the CSVField constructor can still fail
			' ValidateField.
			If (String.IsNullOrWhiteSpace(Name) = True) Then Return False

			For II As Integer = 0 To Name.Length - 1

				Select Case Name(II)

					Case "a"c To "z"c
						Continue For
					Case "A"c To "Z"c
						Continue For
					Case "1"c To "9"c
						Continue For
					Case "0"c
						Continue For

					Case "_"c
						Continue For
					Case " "c
						Continue For
					Case "."c
						Continue For

					Case "ä"c
						Continue For
					Case "ö"c
						Continue For
					Case "ü"c
						Continue For
					Case "Ä"c
						Continue For
					Case "Ö"c
						Continue For
					Case "Ü"c
						Continue For

					Case Else
						Return False

				End Select

			Next

			Return True

		End Function

#End Region

#End Region

#Region "Properties"

		''' <summary>
		''' Gets or sets whether this object can change structure at runtime.
		''' </summary>
		''' <value>Boolean value represents whether this object can change structure at runtime or not.</value>
		''' <remarks></remarks>
		Public Overrides Property CanChangeStructure() As Boolean
			Get
				Return _CanChangeStructure
			End Get
			Set(Value As Boolean)
				_CanChangeStructure = Value
			End Set
		End Property

		''' <summary>
		''' Checks whether this object can encrypt the data queued for saving to the table.
		''' </summary>
		''' <returns>Boolean value represents whether the object encrypt or not when save.</returns>
		''' <remarks></remarks>
		Public Overrides Function CanEncryption() As Boolean

			Return False

		End Function

		''' <summary>
		''' Gets or sets the character that using as delimiter in the loaded file.
		''' </summary>
		''' <value>The character that using as delimiter in the loaded file.</value>
		''' <remarks></remarks>
		Public Property Separator() As Char
			Get
				Return _Separator
			End Get
			Set(Value As Char)
				_Separator = Value
			End Set
		End Property

		''' <summary>
		''' Nothing stays open between calls, since Load and Save open and close the file
		''' themselves, so there is no handle to close or reopen.
		''' </summary>
		Public Overrides Sub CloseHandle()

		End Sub

		Public Overrides Sub ReOpenHandle()

		End Sub

		''' <summary>
		''' Always 0; assigned values are discarded.
		''' </summary>
		Public Overrides Property CodeLevel() As Integer
			Get
				Return 0
			End Get
			Set(Value As Integer)

			End Set
		End Property

#Region "Field"

		''' <summary>
		''' The class that holds field metadata for the CSV file. In this DB should create using this class only!
		''' </summary>
		''' <remarks></remarks>
		<DebuggerDisplay("CSVField({_Name}): Type = {TypeName}")>
		Public Class CSVField

			Inherits Field

#Region "Members"

			''' <summary>
			''' Stays Nothing until ParseLine or a caller sets it through SetType; Write and
			''' TestValueType branch on it.
			''' </summary>
			Protected _Type As Type
			Protected _MaskFieldName As Boolean = False

			Private _FormatString As String
			''' <summary>
			''' Set by ParseLine from the culture that first parsed a Decimal in this column; Write
			''' uses it for Double, Single and Decimal output.
			''' </summary>
			Private _FormatProvider As IFormatProvider

#End Region

#Region "Construtors / Destructors / Dispose"

			''' <summary>
			''' For inheritance only
			''' </summary>
			''' <remarks></remarks>
			Private Sub New()

			End Sub

			''' <summary>
			''' Creates a new instance of the CsvField object
			''' </summary>
			''' <param name="Name">Field name, valid chars: {azA-Z0-9},<br />, ., ", äöüÄÖÜ, (space)</param>
			''' <param name="Type">Type of the field value</param>
			''' <param name="Length">(Optional) Length of the Field, this parameter is ingored</param>
			''' <exception cref="DataBaseException">Throws if<br />, <paramref name="Name" /> is empty<br />, <paramref name="Name" /> contains invalid chars</exception>
			''' <remarks>Creates a new instance with the given Name and Type</remarks>
			Public Sub New(ByVal Name As String, ByVal Type As Type, Optional ByVal FieldSet As FieldSet = Nothing, Optional ByVal Length As Integer = -1)

				If (String.IsNullOrEmpty(Name) = True) Then

					Dim Message As String = "" & Name

					Throw New DataBaseException(Message, DataBaseException.ExceptionType.FieldName_IsEmpty, Me, "", "")

				End If

				If (CheckFieldName(Name) = False) Then

					Dim Message As String = "" & Name

					Throw New DataBaseException(Message, DataBaseException.ExceptionType.FieldName_NotValid, Me, "" & Name, "")

				End If

				_Name = Name
				_Type = Type
				_Length = Length
				_FieldSet = FieldSet

			End Sub

#End Region

#Region "Methods"

			Public ReadOnly Property TypeName() As String
				Get
					' Shown through DebuggerDisplay; untyped fields show fixed text instead of a
					' type name.
					If (_Type Is Nothing) Then Return "JŖɎ͍"

					Return _Type.ToString()
				End Get
			End Property

			''' <summary>
			''' Checks the given Name whether follow the DSDb naming rules or not.
			''' </summary>
			''' <param name="Value">The name to check.</param>
			''' <returns>Bolean value represents whether the Name follow the DSDb naming rules or not.</returns>
			''' <remarks></remarks>
			Public Shared Function CheckFieldName(ByVal Value As String) As Boolean

				' The argument must not be Nothing, because Length is read directly; the
				' constructor rejects empty names before calling this.
				For II As Integer = 0 To Value.Length - 1

					Select Case Value(II)

						Case "a"c To "z"c
							Continue For
						Case "A"c To "Z"c
							Continue For
						Case "0"c
							Continue For
						Case "1"c To "9"c
							Continue For
						Case " "c
							Continue For
						Case "."c
							Continue For
						Case """"c
							Continue For

						Case "ä"c
							Continue For
						Case "ö"c
							Continue For
						Case "ü"c
							Continue For
						Case "Ä"c
							Continue For
						Case "Ö"c
							Continue For
						Case "Ü"c
							Continue For

						Case Else
							Return False

					End Select

				Next

				Return True

			End Function

			''' <summary>
			''' Both length properties return _Length: -1 by default, or 5 or 10 after ParseLine has
			''' inferred a time or date.
			''' </summary>
			Public Overrides ReadOnly Property BinaryLength() As Integer
				Get
					Return _Length
				End Get
			End Property

			''' <summary>
			''' Clones the Field.
			''' </summary>
			''' <returns>Field</returns>
			''' <remarks></remarks>
			Public Overrides Function Clone() As Field

				' Copies the name, type, length and field set reference into a new instance; the
				' formatting members keep their defaults.
				Dim Obj As New CSVField()

				Obj._Name = _Name
				Obj._Type = _Type
				Obj._Length = _Length
				Obj._FieldSet = _FieldSet

				Return Obj

			End Function

			''' <summary>
			''' Clones the Field with the given FieldSet reference.
			''' </summary>
			''' <returns>Field</returns>
			''' <remarks></remarks>
			Public Overrides Function Clone(ByVal FieldSet As FieldSet) As Field

				Dim Obj As New CSVField()

				Obj._Name = _Name
				Obj._Type = _Type
				Obj._Length = _Length
				Obj._FieldSet = FieldSet

				Return Obj

			End Function

			Public Overrides ReadOnly Property DataLength() As Integer
				Get
					Return _Length
				End Get
			End Property

			Public Overrides Function Self() As Field

				Return Me

			End Function

			Public Overrides Function TypeDescription() As String

				Return _Type.ToString()

			End Function

			''' <summary>
			''' Returns a string that represents the Type of the value
			''' </summary>
			''' <returns>Type name</returns>
			''' <remarks></remarks>
			Public Overrides Function TypeOfValue() As String

				Return _Type.ToString()

			End Function

			Public Overrides Function ValueType() As Type

				Return _Type

			End Function

			''' <summary>
			''' Only changes the declared type; values already stored in records are not converted
			''' here.
			''' </summary>
			Public Sub SetType(ByVal Type As Type)

				_Type = Type

			End Sub

			Public Sub SetLength(ByVal Length As Integer)

				_Length = Length

			End Sub

			''' <summary>
			''' For this specified object Read must never used
			''' </summary>
			''' <param name="Buffer">Binary data buffer, not used for this object.</param>
			''' <returns>Nothing</returns>
			''' <remarks>For this specified object Read must never used</remarks>
			Public Overrides Function Read(Buffer() As Byte) As Object

				Return Nothing

			End Function

			Public Property FormatString() As String
				Get
					Return _FormatString
				End Get
				Set(Value As String)
					_FormatString = Value
				End Set
			End Property

			''' <summary>
			''' Formats the output of "Write" using the given provider. The provider only used in case of when the "Field.ValueType" is one of the "System.TypeCodes: Double, Decimal, Single"
			''' </summary>
			''' <value>An <see cref="IFormatProvider" /> that specifies the number format of the output of "Write".</value>
			''' <remarks></remarks>
			Public Property FormatProvider() As IFormatProvider
				Get
					Return _FormatProvider
				End Get
				Set(Value As IFormatProvider)
					_FormatProvider = Value
				End Set
			End Property

			''' <summary>
			''' For this specified object Write must never used
			''' </summary>
			''' <param name="Buffer">Binary data buffer, not used for this object.</param>
			''' <param name="Value">Value to write.</param>
			''' <returns>False</returns>
			''' <remarks>For this specified object Write must never used</remarks>
			Public Overrides Function Write(Buffer As Byte(), Value As Object) As Boolean

				Return False

			End Function

			''' <summary>
			''' Writes the given <paramref name="Value" /> to string by format it with the FormatString and the FormatProvider.
			''' </summary>
			''' <param name="Value">The value to write.</param>
			''' <returns>The formatted string value</returns>
			''' <remarks></remarks>
			Public Overloads Function Write(ByVal Value As Object) As String

				' Nothing becomes an empty cell. String and unlisted types are quoted, with inner
				' quotes doubled, so He said "x" is written with each quote doubled inside outer
				' quotes. Integer values come back as the object and convert implicitly to text.
				' Any exception yields an empty cell.
				If (Value Is Nothing) Then Return ""

				Try
					Select Case _Type

						Case GetType(String)
							Return """" & DirectCast(Value, String).Replace("""", """""") & """"

						Case GetType(Int32)
							Return Value

						Case GetType(UInt32)
							Return Value

						Case GetType(Int64)
							Return Value

						Case GetType(Double)
							If (_FormatProvider Is Nothing) Then
								If (String.IsNullOrEmpty(_FormatString) = True) Then
									Return CDbl(Value).ToString()
								Else
									Return CDbl(Value).ToString(_FormatString)
								End If
							Else
								If (String.IsNullOrEmpty(_FormatString) = True) Then
									Return CDbl(Value).ToString(_FormatProvider)
								Else
									Return CDbl(Value).ToString(_FormatString, _FormatProvider)
								End If
							End If

						Case GetType(Single)
							If (_FormatProvider Is Nothing) Then
								If (String.IsNullOrEmpty(_FormatString) = True) Then
									Return CSng(Value).ToString()
								Else
									Return CSng(Value).ToString(_FormatString)
								End If
							Else
								If (String.IsNullOrEmpty(_FormatString) = True) Then
									Return CSng(Value).ToString(_FormatProvider)
								Else
									Return CSng(Value).ToString(_FormatString, _FormatProvider)
								End If
							End If

						Case GetType(Decimal)
							If (_FormatProvider Is Nothing) Then
								If (String.IsNullOrEmpty(_FormatString) = True) Then
									Return CDec(Value).ToString()
								Else
									Return CDec(Value).ToString(_FormatString)
								End If
							Else
								If (String.IsNullOrEmpty(_FormatString) = True) Then
									Return CDec(Value).ToString(_FormatProvider)
								Else
									Return CDec(Value).ToString(_FormatString, _FormatProvider)
								End If
							End If

						' Dates use FormatString only; FormatProvider is not consulted for them.
						Case GetType(DateTime)
							If (String.IsNullOrEmpty(_FormatString) = True) Then
								Return DirectCast(Value, DateTime).ToString()
							Else
								Return DirectCast(Value, DateTime).ToString(_FormatString)
							End If

						Case GetType(Boolean)
							Return DirectCast(Value, Boolean).ToString()

						Case Else
							Return """" & CStr(Value).Replace("""", """""") & """"

					End Select
				Catch
					Return ""
				End Try

			End Function

			''' <summary>
			''' True when the value's type equals the field type or when the value converts
			''' implicitly to it; a failed conversion, or a Nothing value that makes GetType throw,
			''' returns False.
			''' </summary>
			Public Function TestValueType(ByVal Value As Object) As Boolean

				Try
					Select Case _Type

						Case Value.GetType()
							Return True

						Case GetType(String)
							Return (TryCast(Value, String) IsNot Nothing)

						Case GetType(Int32)
							Dim II As Integer = Value
							Return True

						Case GetType(UInt32)
							Dim II As UInteger = Value
							Return True

						Case GetType(Int64)
							Dim II As Int64 = Value
							Return True

						Case GetType(Double)
							Dim II As Double = Value
							Return True

						Case GetType(Single)
							Dim II As Single = Value
							Return True

						Case GetType(Decimal)
							Dim II As Decimal = Value
							Return True

						Case GetType(System.DateTime)
							Return IsDate(Value)

						Case GetType(Boolean)
							Dim Bl As Boolean = Value
							Return True

						Case Else
							Return False

					End Select
				Catch
					Return False
				End Try

			End Function

			''' <summary>
			''' With _MaskFieldName set, the name is written between '#' characters in the header
			''' line.
			''' </summary>
			Public Function RAWFieldDefinition() As String

				If (_MaskFieldName = True) Then

					Return "#" & _Name & "#"

				Else

					Return _Name

				End If

			End Function

#End Region

		End Class

#End Region

#End Region

#Region "Overrides"

		Public Overrides Property [IsReadOnly]() As Boolean
			Get
				Return _IsReadOnly
			End Get
			Set(value As Boolean)
				_IsReadOnly = value
			End Set
		End Property

		''' <summary>
		''' Keys are not supported for text tables, so any assignment throws.
		''' </summary>
		Public Overrides WriteOnly Property Key() As System.Security.SecureString
			Set(value As System.Security.SecureString)
				Throw New NotSupportedException("")
			End Set
		End Property

		''' <summary>
		''' File name without folder or extension; tables built from memory without a file name have
		''' no name.
		''' </summary>
		Public Overrides ReadOnly Property Name() As String
			Get
				Return IO.Path.GetFileNameWithoutExtension(_FileName)
			End Get
		End Property

		''' <summary>
		''' The getter throws for positions outside the list. The setter ignores values that are not
		''' CSVRecord. Position -1 takes the record's own Position and retries; a position equal to
		''' the count appends; a lower one replaces; a higher one is ignored. With three records,
		''' position 3 appends and position 5 does nothing.
		''' </summary>
		Default Public Overrides Property [Record](ByVal Position As Long) As Record
			Get
				Return CType(_Records(CInt(Position)), CSVRecord)
			End Get
			Set(Value As Record)

				Dim CSVRec = TryCast(Value, CSVRecord)

				If (CSVRec Is Nothing) Then Return

				Dim IntPos As Integer

Retry:
				IntPos = CInt(Position)

				Select Case IntPos

					Case -1
						Position = Value.Position
						GoTo Retry

					Case _Records.Count
						_Records.Add(CSVRec)
						_Dirty = True

					Case Is < _Records.Count
						_Records(CInt(Position)) = CSVRec
						_Dirty = True

				End Select

			End Set
		End Property

		Public Overrides Function RecordAdd() As Record

			Dim Values As Object() = New Object(0 To _FieldSet.Count - 1) {}
			' The new record gets the current count as its position and one Nothing value per
			' field.
			Dim Record = New CSVRecord(_FieldSet, Values, _Records.Count)

			_Records.Add(Record)
			_Dirty = True

			Return Record

		End Function

		Public Overrides Function RecordAdd(ParamArray Values() As Object) As Long

			' Returns -1 for no values, and otherwise the count before adding, which is the index
			' of the first new record.
			If (Values Is Nothing OrElse Values.Length = 0) Then Return -1

			Dim Index As Long = _Records.Count

Label:
			' When the first item is a CSVRecord, every CSVRecord in the array is appended and
			' other items are skipped. A single nested object array or List(Of CSVRecord) is
			' unwrapped and tested again.
			If (TypeOf (Values(0)) Is CSVRecord) Then

				Dim Count As Integer = 0

				For II As Integer = 0 To Values.GetUpperBound(0)

					Dim JJ As CSVRecord = TryCast(Values(II), CSVRecord)

					If (JJ IsNot Nothing) Then

						_Records.Add(JJ)
						Count += 1

					End If

				Next

				If (Count <= 0) Then Return -1

				_Dirty = True
				Return Index

			ElseIf (Values.Length = 1 AndAlso TypeOf Values(0) Is Array) Then

				Values = DirectCast(Values(0), Object())
				GoTo Label

			ElseIf (Values.Length = 1 AndAlso TypeOf Values(0) Is List(Of CSVRecord)) Then

				Values = DirectCast(Values(0), List(Of CSVRecord)).ToArray()
				GoTo Label

			End If

			' Plain values fill one slot per field: with three fields, RecordAdd(1, 2) stores 1, 2
			' and Nothing, and values beyond the field count are dropped.
			Dim Value(0 To _FieldSet.Count - 1) As Object

			For II As Integer = 0 To Math.Min(Me.FieldSet.Count - 1, Values.GetUpperBound(0))

				Value(II) = Values(II)

			Next

			Dim Temp As New CSVRecord(_FieldSet, Value, Index)

			_Records.Add(Temp)
			_Dirty = True

			Return Index

		End Function

		Public Overrides ReadOnly Property RecordCount() As Long
			Get
				Return _Records.Count
			End Get
		End Property

		''' <summary>
		''' Nothing to sync: deleted records stay in memory and are only left out when Save writes
		''' the file.
		''' </summary>
		Public Overrides Sub SyncDeletedFlag(ByVal R As Record)

		End Sub

		''' <summary>
		''' See <see cref="TestName(String)">CSVTable.TestName</see>
		''' </summary>
		''' <param name="Field">The <see cref="Field.Name">Field Name</see> to check.</param>
		''' <returns>See <see cref="TestName(String)">CSVTable.TestName()</see></returns>
		''' <remarks></remarks>
		Public Overrides Function ValidateField(ByVal Field As Field) As Boolean

			' Requires a CSVField whose name passes TestName. Only a DataLength of 0 is rejected,
			' so the default length of -1 passes.
			Dim CSVFld As CSVField = TryCast(Field, CSVField)

			If (CSVFld Is Nothing) Then Return False

			If (TestName(Field.Name) = False) Then Return False

			Select Case CSVFld.DataLength
				Case 0
					Return False
				Case Else
					Return True
			End Select

		End Function

#End Region

#Region "IDisposable Methods"

		''' <summary>
		''' Only records that disposal happened; the table holds no open stream to release.
		''' </summary>
		Protected Overridable Sub Dispose(ByVal disposing As Boolean)

			If Not _Disposed Then

				_Disposed = True

			End If

		End Sub

		Public Overrides ReadOnly Property IsDisposed() As Boolean
			Get
				Return _Disposed
			End Get
		End Property

		Public Sub Dispose() Implements IDisposable.Dispose
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub

#End Region

#End Region

	End Class

End Namespace
