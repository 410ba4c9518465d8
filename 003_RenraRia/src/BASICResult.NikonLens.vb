Imports System.Text
Imports RenraRia.Picture

Partial Public Class BASICResult
    Implements RenraRia.Localization.ILocalizationResource

    Partial Private Class Token

        ''' <summary>
        ''' Reads the lens-data and lens-type tags from the maker-note IFD and dispatches on
        ''' FormatVersion of the data. Most cases build an id from a 7-byte slice plus the lens
        ''' type; some versions are decoded first with DecryptNikonData, keyed by the shutter count
        ''' and serial number tags.
        ''' </summary>
        Private Function GetNikonLensId() As String
            Dim lensData As Byte()
            Dim lensType As Integer
            Dim makerNotes, rootIfd As IFD
            Dim lensTypeTag, lensDataTag As IFDTag
            ' Static, so the not-available text is computed once and reused on every early return.
            Static notAvailable As String = qi.gdo("")
            rootIfd = _Parent.mv_ExifTranslateTags.RootIFD
            Try
                makerNotes = _Parent.mv_ExifTranslateTags.Root.GetIFDByDef(IFDPos.MakerNotesIFD)
            Catch ex As Exception
                Return notAvailable
            End Try
            If makerNotes Is Nothing Then
                Return notAvailable
            End If
            lensDataTag = makerNotes.Tag(ExifTag.LensData)
            lensTypeTag = makerNotes.Tag(ExifTag.LensType)
            If lensDataTag Is Nothing OrElse lensTypeTag Is Nothing Then
                Return notAvailable
            End If
            lensData = TryCast(lensDataTag.Value, Byte())
            ' Lens data must be a byte array of at least 20 bytes before any slice is taken.
            ' Anything else returns notAvailable.
            If lensData Is Nothing OrElse lensData.Length < 20 Then
                Return notAvailable
            End If
            Try
                lensType = CInt(lensTypeTag.Value)
            Catch
                Return notAvailable
            End Try
            ' The cases differ in whether the data is decoded first and where the 7-byte slice
            ' starts: 6, 11 or 12.
            Select Case FormatVersion(lensData)
                Case qi.gdo("5ĭȲ̱")
                    Return FormatLensId(CopySubArray(lensData, 6, 7), lensType)
                Case qi.gdo("5ĭȲ̰"), qi.gdo("6ĭȲ̱")
                    Return FormatLensId(CopySubArray(lensData, 11, 7), lensType)
                Case qi.gdo("6ĭȲ̰"), qi.gdo("6ĭȲ̳"), qi.gdo("6ĭȲ̲")
                    Dim countTag As IFDTag = makerNotes.Tag(ExifTag.ShutterCount)
                    Dim serialTag As IFDTag = makerNotes.Tag(ExifTag.SerialNumber)
                    If countTag Is Nothing OrElse serialTag Is Nothing Then
                        Return notAvailable
                    End If
                    ' Start 4 with length -1 decodes from byte 4 to the end and leaves bytes 0 to
                    ' 3 as read.
                    Return FormatLensId(CopySubArray(DecryptNikonData(lensData, countTag.Value, serialTag.Value, 4, -1), 11, 7), lensType)
                Case qi.gdo("6ĭȲ̵")
                    Dim countTag As IFDTag = makerNotes.Tag(ExifTag.ShutterCount)
                    Dim serialTag As IFDTag = makerNotes.Tag(ExifTag.SerialNumber)
                    If countTag Is Nothing OrElse serialTag Is Nothing Then
                        Return notAvailable
                    End If
                    Return FormatLensId(CopySubArray(DecryptNikonData(lensData, countTag.Value, serialTag.Value, 4, -1), 12, 7), lensType)
                Case qi.gdo("0ĭȲ̱"), qi.gdo("0ĭȲ̰")
                    Dim countTag As IFDTag = makerNotes.Tag(ExifTag.ShutterCount)
                    Dim serialTag As IFDTag = makerNotes.Tag(ExifTag.SerialNumber)
                    ' This case returns text: 64 bytes from offset 396 of the decoded data, cut by
                    ' ASCIIZ.
                    Return TextExtension.ASCIIZ(Encoding.Default.GetString(DecryptNikonData(lensData, countTag.Value, serialTag.Value, 4, -1), 396, 64))
                Case Else
                    Dim countTag As IFDTag = makerNotes.Tag(ExifTag.ShutterCount)
                    Dim serialTag As IFDTag = makerNotes.Tag(ExifTag.SerialNumber)
                    ' An unrecognised version returns a resource message followed by the version
                    ' string.
                    Return BASICResult._Resources(21) & qi.gdo("8ġ") & FormatVersion(lensData)
            End Select
        End Function

        ''' <summary>
        ''' Produces eight fields: bytes 0 to 6 of data, then lensType, all formatted with the same
        ''' format string and joined by one separator. Bytes past index 6 are ignored, and fewer
        ''' than 7 bytes give resource 22.
        ''' </summary>
        Private Function FormatLensId(data As Byte(), lensType As Integer) As String
            If Not IsArray(data) Then
                Return BASICResult._Resources(22)
            End If
            If data.Length < 7 Then
                Return BASICResult._Resources(22)
            End If
            Dim result As String
            Dim builder As New StringBuilder()
            builder.Append(data(0).ToString(qi.gdo("Zĳ")))
            For index As Integer = 1 To 6
                builder.Append(qi.gdo("!") & data(index).ToString(qi.gdo("Zĳ")))
            Next
            builder.Append(qi.gdo("!") & lensType.ToString(qi.gdo("Zĳ")))
            Try
                result = builder.ToString()
            Finally
                builder = Nothing
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Returns a copy of data in which bytes startIndex..endIndex are XORed with a running key.
        ''' Per byte, key += keyStep and keyStep += serialKey, both mod 256. If serialKey were 2 and
        ''' key started at 10, keyStep would be 192, the first byte would get 202, and the second
        ''' would get (202+194)&amp;255 = 140.
        ''' </summary>
        Private Function DecryptNikonData(data As Byte(), countValue As Object, serialValue As Object, startIndex As Integer, length As Integer) As Byte()
            ' 256-byte lookup tables
            Static serialTable As Byte() = New Byte(255) {}
            Static countTable As Byte() = New Byte(255) {}
            Dim result As Byte()
            Dim serialKey, key, keyStep, countKey, endIndex, i, count As Integer
            Dim modelTag As IFDTag
            Dim model As String
            ' A non-numeric serial is replaced by a number chosen from the root Model text. A
            ' missing Model throws.
            If Not IsNumeric(serialValue) Then
                modelTag = _Parent.mv_ExifTranslateTags.RootIFD.Tag(ExifTag.Model)
                If modelTag Is Nothing OrElse modelTag.Value Is Nothing Then
                    Throw New ApplicationException(BASICResult._Resources(23))
                End If
                model = CStr(modelTag.Value)
                Select Case True
                    Case model.Contains(qi.gdo("@ıȲ̱"))
                        serialValue = 96
                    Case model.Contains(qi.gdo("Gķȱ"))
                        serialValue = 34
                    Case Else
                        serialValue = 96
                End Select
            End If
            If Not IsNumeric(countValue) Then
                Throw New ApplicationException(BASICResult._Resources(25))
            End If
            If Not IsNumeric(serialValue) Then
                Throw New ApplicationException(BASICResult._Resources(26))
            End If
            ' Length -1 means up to the last byte, and any end past the array is clamped to the
            ' last index.
            If length = -1 Then
                endIndex = data.GetUpperBound(0)
            Else
                endIndex = startIndex + length - 1
            End If
            If endIndex > data.GetUpperBound(0) Then
                endIndex = data.GetUpperBound(0)
            End If
            count = CInt(countValue)
            ' The four bytes of count are XORed into one index in 0..255. For example, count 258
            ' has bytes 2,1,0,0, giving 3.
            countKey = (count And 255) Xor ((count >> 8) And 255) Xor ((count >> 16) And 255) Xor ((count >> 24) And 255)
            serialKey = serialTable(CInt(serialValue) And 255)
            key = countTable(countKey)
            keyStep = 96 * serialKey
            ' The input array is left unchanged, and bytes outside the range keep their values in
            ' the copy.
            result = New Byte(data.GetUpperBound(0)) {}
            Array.Copy(data, result, result.Length)
            For i = startIndex To endIndex
                key = (key + keyStep) And 255
                keyStep = (keyStep + serialKey) And 255
                result(i) = result(i) Xor CByte(key)
            Next
            Return result
        End Function

        ''' <summary>
        ''' Contains lowercases only Word, not Text, so a match needs Text to be stored in lowercase
        ''' already.
        ''' </summary>
        Friend Class LowerCaseText
            Public Text As String

            Public ReadOnly Property Contains(Word As String) As Boolean
                Get
                    Return Text.Contains(Word.ToLower())
                End Get
            End Property
        End Class

    End Class

    Partial Private Class OperatorPriority
        Public Index As Integer

        Public Sub New()
            ' -1 marks a priority and index that have not been assigned yet.
            Priority = -1
            Index = -1
        End Sub
    End Class

End Class
