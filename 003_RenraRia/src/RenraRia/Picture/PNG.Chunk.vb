Imports System.IO
Imports System.Text

Namespace RenraRia.Picture

  Partial Public Class PNG
    Implements MetaPicture

    Partial Public Class Chunk

#Region "Load Methods"

      ''' <summary>
      ''' Serializes the chunk into headerBinData at mark in the order length, type, data bytes,
      ''' then CRC. mark is passed ByRef and moved past everything written, so repeated calls append
      ''' chunks one after another. The return value equals that advance: a 13-byte payload moves
      ''' mark by 25.
      ''' </summary>
      Public Function Write(ByVal headerBinData As Binary, ByRef mark As Integer) As Integer

        'Make sure that the CRC is correct.
        'It may not be, due to these values being loaded directly into the chunk property and not through
        'the ChunkData propertly which re-calculates the CRC.
        If _Dirty Then
          ' When _Dirty is False nothing is recomputed, so a value assigned through the CRC
          ' property is written to the output unchanged.
          _CRC = Me.CalculateCRC
        End If

        ' One count serves as both the length field and the step for mark, so the two always
        ' agree.
        Dim chunkLen As Integer = _ChunkData.Count

        'Length...
        headerBinData.setInteger(mark, chunkLen)
        mark += 4

        'Type...
        headerBinData.setString(mark, _ChunkType, -1)
        ' The type always advances mark by 4, so _ChunkType must encode to exactly four bytes for
        ' the data to land at the right place.
        mark += 4

        'Data...
        headerBinData.setByteArray(mark, _ChunkData.toArray, -1)
        mark += chunkLen

        'CRC...
        headerBinData.setUInteger(mark, _CRC)
        mark += 4

        ' 12 is the 4-byte length, 4-byte type and 4-byte CRC around the data.
        Return (chunkLen + 12)
      End Function

#End Region

      Public ReadOnly Property Length As UInteger
        Get
          ' A chunk with no data reports 0 instead of throwing, and the Integer count is widened
          ' to UInteger.
          Return (If(_ChunkData Is Nothing, 0, _ChunkData.Count))
        End Get
      End Property

      Public Property ChunkType As String
        Get
          Return _ChunkType
        End Get
        Set(value As String)
          ' Nothing is accepted and clears the type. Any other string whose length is not 4 is
          ' dropped by Exit Property, which leaves both the type and Order unchanged.
          If (value Is Nothing) Then
            _ChunkType = Nothing
          Else
            If (value.Length = 4) Then
              _ChunkType = value
            Else
              Exit Property
            End If
          End If
          ' Order is recomputed on every accepted assignment so that sorting follows the type. A
          ' Nothing type gets Integer.MaxValue.
          _Order = Chunk.OrderOfChunkType(_ChunkType)
        End Set
      End Property

      Public ReadOnly Property Name As String
        Get
          Return _ChunkType
        End Get
      End Property

      Public ReadOnly Property Order As Integer
        Get
          Return _Order
        End Get
      End Property

      Public Property ChunkData As Binary
        Get
          Return _ChunkData
        End Get
        Set(value As Binary)
          If (value Is Nothing) Then
            ' A Nothing assignment becomes an empty Binary tagged with the chunk type, so later
            ' Count and CRC calls never meet Nothing.
            value = New Binary(Nothing, "OŌ", _ChunkType, BinaryCharSet.Default, -1)
          End If
          _ChunkData = value
          ' The CRC is recomputed at once, so Test returns True after any assignment here. Unlike
          ' the Value setter, this does not notify the parent.
          _CRC = CalculateCRC()
        End Set
      End Property

      Public Property Value As ChunkValue
        Get
          ' Each read parses the raw bytes into a new typed object. Edits to that object reach the
          ' chunk only when it is assigned back through Value.
          If (_ChunkData Is Nothing) Then
            Return Nothing
          End If
          Select Case _ChunkType
            Case "MŋɆ͓" : Return New ChunkHeader(_ChunkData)   'IHDR
            Case "pņɚ͵" : Return New ChunkTextValue(Me._ChunkData)
            Case "~ŗɚ͵" : Return New ChunkCompressedTextValue(_ChunkData)
            Case "mŗɚ͵" : Return New ChunkTextInternationalValue(_ChunkData)
            Case "fŮɖ͠" : Return New ChunkBinaryMeta(_ChunkData)  'fcTL
            Case "Tŏɖ̈́" : Return New ChunkPalette(_ChunkData)   'PLTE
            ' This case and the sBIT case read ColorType from the parent's header, so they need a
            ' parent whose header is loaded.
            Case "pőɌ͒" : Return New ChunkPaletteTransparency(_ChunkData, _Parent._HDR.ColorType) 'tRNS
            Case "cłɏ̀" : Return New ChunkGamma(_ChunkData) 'gAMA
            Case "gŋɐ͌" : Return New ChunkPrimaryChromaticities(Me._ChunkData)   'cHRM
            Case "mŀɁ͑" : Return New ChunkICCProfile(_ChunkData)    'iCCP
            Case "fňɅͅ" : Return New ChunkColor(_ChunkData, _Parent._HDR.ColorType)  'sBIT
            Case "tŋɛͲ" : Return New ChunkDPI(_ChunkData) 'pHYs
            Case "pŊɏ̈́" : Return New ChunkTime(_ChunkData) 'tIME
            Case "kŅɄͲ" : Return New ChunkOffset(_ChunkData)    'oFFs

            ' Types without a dedicated parser are exposed as a ChunkBinary whose BinData is set
            ' from _ChunkData.
            Case Else
              Dim retVal As New ChunkBinary
              With retVal
                .BinData = _ChunkData
              End With
              Return retVal
          End Select
        End Get
        Set(value As ChunkValue)
          ' value.Data serializes the typed object back to bytes. A Nothing value throws here,
          ' before the chunk changes.
          _ChunkData = value.Data
          'Recalculate the CRC...
          _CRC = Me.CalculateCRC()
          ' The parent is told only after data and CRC are both updated, so it is handed a
          ' consistent chunk.
          _Parent.InternDirty(eUpdate.ChangeChunk, Me, value)
        End Set
      End Property

      Public Property CRC As UInteger
        Get
          Return _CRC
        End Get
        Set(value As UInteger)
          ' Stored without comparing it to the data; Test reports whether it matches.
          _CRC = value
        End Set
      End Property

      Public Function Test() As Boolean
        ' CalculateCRC creates an empty _ChunkData when none is set, so calling Test can change
        ' the chunk.
        If (_CRC.Equals(CalculateCRC())) Then
          Return True
        End If
        Return False
      End Function

      ''' <summary>
      ''' Sort key for chunk placement: lower values come first. Listed types get fixed ranks in
      ''' groups 0–19, 50–57, 100 and 500–503. Unknown types get Integer.MaxValue - 2, which places
      ''' them after every listed type except the one ranked Integer.MaxValue - 1. Nothing and empty
      ''' rank last.
      ''' </summary>
      Public Shared Function OrderOfChunkType(ByVal chunkType As String) As Integer
        ' Determines the order of a chunk in the file.
        ' 0 is the lowest.
        Select Case chunkType
          Case Nothing, "" : Return [Integer].MaxValue
          Case "MŋɆ͓" : Return 0
          Case "tŋɛͲ" : Return 1
          Case "pŊɏ̈́" : Return 2
          Case "wŗɇ͓" : Return 3
          Case "pśɏ͑" : Return 4
          Case "fŮɖ͠" : Return 5
          Case "gŋɐ͌" : Return 10
          Case "`Őɋ͆" : Return 11
          Case "cłɏ̀" : Return 12
          Case "mŀɁ͑" : Return 13
          Case "wŁɋ͕" : Return 14
          Case "wőɅ̓" : Return 15
          Case "mŗɚ͵" : Return 16
          Case "pņɚ͵" : Return 17
          Case "~ŗɚ͵" : Return 18
          Case "rųɃͦ" : Return 19
          Case "Tŏɖ̈́" : Return 50
          Case "fňɅͅ" : Return 51
          Case "lŊɑ͕" : Return 52
          Case "pőɌ͒" : Return 53
          Case "wœɎ͕" : Return 54
          Case "kŅɄͲ" : Return 55
          Case "wŀɃ͍" : Return 56
          Case "tŀɃ͍" : Return 57
          Case "MŇɃ͕" : Return 100
          Case "cŊɄͦ" : Return 500
          Case "cŊɄ͵" : Return 501
          Case "ăĀìųƪʰ̑" : Return 502
          Case "bőɃ͢" : Return 503
          Case "MņɌͅ" : Return [Integer].MaxValue - 1
          Case Else
            Return [Integer].MaxValue - 2
        End Select
      End Function

      ''' <summary>
      ''' Tells whether a type may occur more than once. Unknown types are allowed repeatedly, while
      ''' Nothing and empty are not.
      ''' </summary>
      Public Shared Function IsMultiple(ByVal chunkType As String) As Boolean
        Select Case chunkType
          Case Nothing, "" : Return False
          Case "MŋɆ͓" : Return False
          Case "tŋɛͲ" : Return False
          Case "pśɏ͑" : Return False
          Case "fŮɖ͠" : Return True
          Case "pŊɏ̈́" : Return False
          Case "gŋɐ͌" : Return False
          Case "cłɏ̀" : Return False
          Case "mŀɁ͑" : Return False
          Case "wŁɋ͕" : Return False
          Case "wőɅ̓" : Return False
          Case "mŗɚ͵" : Return True
          Case "pņɚ͵" : Return True
          Case "~ŗɚ͵" : Return True
          Case "Tŏɖ̈́" : Return False
          Case "fňɅͅ" : Return False
          Case "lŊɑ͕" : Return False
          Case "pőɌ͒" : Return False
          Case "wœɎ͕" : Return True
          Case "MŇɃ͕" : Return True
          Case "cŊɄͦ" : Return True
          Case "cŊɄ͵" : Return True
          Case "ăĀìųƪʰ̑" : Return True
          Case "bőɃ͢" : Return True
          Case "kŅɄͲ" : Return False
          Case "wŀɃ͍" : Return False
          Case "wŗɇ͓" : Return False
          Case "tŀɃ͍" : Return False
          Case "rųɃͦ" : Return False
          Case "MņɌͅ" : Return False
          Case Else : Return True
        End Select
      End Function

#Region "CRC"

      ''' <summary>
      ''' Builds the 256-entry table for the reflected CRC-32 polynomial &amp;HEDB88320. Each byte
      ''' value is shifted right eight times, and the polynomial is XORed in whenever the bit
      ''' shifted out is 1. For n = 0 the entry stays 0; for n = 1 it becomes &amp;H77073096.
      ''' </summary>
      Private Shared Function MakeCRCTable() As UInteger()
        ' Make the table for a fast CRC.
        Dim crcVal As UInteger
        Dim n, k As Integer

        Dim table(255) As UInteger
        For n = 0 To 255
          crcVal = CType(n, UInteger)
          For k = 0 To 7
            If ((crcVal And 1) <> 0UI) Then
              crcVal = &HEDB88320UI Xor (crcVal >> 1)
            Else
              crcVal = crcVal >> 1
            End If
          Next k
          table(n) = crcVal
        Next n
        Return table
      End Function

      ''' <summary>
      ''' The checksum covers the type bytes followed by the data bytes, not the length field. Each
      ''' byte is XORed with the low 8 bits of the running value to pick a table entry, and that
      ''' entry is XORed with the running value shifted right by 8.
      ''' </summary>
      Public Function CalculateCRC() As UInteger
        ' Update a running CRC with the bytes of the chunk type and data--the CRC
        ' should be initialized to all 1's, and the transmitted value
        ' is the 1's complement of the final running CRC.
        Dim c As UInteger = UInteger.MaxValue
        If (_ChunkData Is Nothing) Then
          _ChunkData = New Binary(Nothing, "OŌ", _ChunkType, BinaryCharSet.Default, -1)
        End If
        Dim cdha, chta As Byte()
        cdha = _ChunkData.toArray
        ' Type bytes come from Encoding.Default, so their count depends on that encoding.
        chta = System.Text.Encoding.Default.GetBytes(_ChunkType)
        Dim n, cdhau, chtau As Integer
        chtau = chta.GetUpperBound(0)
        For n = 0 To chtau
          c = _CRC_Table(chta(n) Xor (c And &HFFUI)) Xor (c >> 8)
        Next
        ' For empty data GetUpperBound(0) is -1 and the loop is skipped, leaving the checksum of
        ' the type alone.
        cdhau = cdha.GetUpperBound(0)
        For n = 0 To cdhau
          c = _CRC_Table(cdha(n) Xor (c And &HFFUI)) Xor (c >> 8)
        Next
        Return c Xor UInteger.MaxValue
      End Function

#End Region

      Public Function [Structure](Optional p As Integer = 0, Optional pad As String = vbTab, Optional c As Char = " "c) As String
        Dim sb As New StringBuilder
        sb.Append(JPEG.Indent(p, pad) & _ChunkType & "-Ňɑ́м" & Me.CRC.ToString & "" & _ChunkData.Count & "(")
        p += 1
        ' Two types print only the header line. All others append ";" and the value's own dump one
        ' indentation level deeper.
        Select Case _ChunkType
          Case "MŇɃ͕" : sb.AppendLine()
          Case "MņɌͅ" : sb.AppendLine()
          Case Else
            sb.AppendLine(";")
            sb.AppendLine(Value.Structure(p, pad, c))
        End Select
        p -= 1
        ' Drops the last two characters, the line break AppendLine put at the end.
        Return sb.ToString(0, sb.Length - 2)
      End Function

    End Class

    ''' <summary>
    ''' Typed view of a chunk's bytes. Data turns it back into chunk bytes, and Structure returns an
    ''' indented text dump.
    ''' </summary>
    Public MustInherit Class ChunkValue

      Public MustOverride Function Data() As Binary
      Public MustOverride Function [Structure](Optional p As Integer = 0, Optional pad As String = vbTab, Optional c As Char = " "c) As String

    End Class

  End Class

End Namespace
