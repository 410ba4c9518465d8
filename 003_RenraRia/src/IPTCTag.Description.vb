Imports IxteRio.SolbeVik
Imports RenraRia.Localization

Partial Public Class IPTCTag
    Implements ILocalizationResource

    ''' <summary>
    ''' Looks up the localized name by record, then by tag number. Any tag not listed, or any record
    ''' not listed, returns the four-digit hex code from xHexTag instead of throwing. A Nothing or
    ''' too-short table still throws.
    ''' </summary>
    Public ReadOnly Property Description As String
        Get
            ' Tag numbers repeat across records, so the record must be matched first. For example,
            ' tag 0 has a different entry in every record.
            Select Case Section
                Case IPTCRecord.Envelope
                    Select Case Tag
                        Case 0
                            Return _Resources(0)
                        Case 5
                            Return _Resources(1)
                        Case 20
                            Return _Resources(2)
                        Case 22
                            Return _Resources(3)
                        Case 30
                            Return _Resources(4)
                        Case 40
                            Return _Resources(5)
                        Case 50
                            Return _Resources(6)
                        Case 60
                            Return _Resources(7)
                        Case 70
                            Return _Resources(8)
                        Case 80
                            Return _Resources(9)
                        Case 90
                            Return _Resources(10)
                        Case 100
                            Return _Resources(11)
                        Case 120
                            Return _Resources(12)
                        Case 122
                            Return _Resources(13)
                        Case Else
                            Return xHexTag()
                    End Select
                Case IPTCRecord.Application
                    Select Case Tag
                        Case 0
                            Return _Resources(14)
                        Case 3
                            Return _Resources(15)
                        Case 4
                            Return _Resources(16)
                        Case 5
                            Return _Resources(17)
                        Case 7
                            Return _Resources(18)
                        Case 8
                            Return _Resources(19)
                        Case 10
                            Return _Resources(20)
                        Case 12
                            Return _Resources(21)
                        Case 15
                            Return _Resources(22)
                        Case 20
                            Return _Resources(23)
                        Case 22
                            Return _Resources(24)
                        Case 25
                            Return _Resources(25)
                        Case 26
                            Return _Resources(26)
                        Case 27
                            Return _Resources(27)
                        Case 30
                            Return _Resources(28)
                        Case 35
                            Return _Resources(29)
                        Case 37
                            Return _Resources(30)
                        Case 38
                            Return _Resources(31)
                        Case 40
                            Return _Resources(32)
                        Case 42
                            Return _Resources(33)
                        Case 45
                            Return _Resources(34)
                        Case 47
                            Return _Resources(35)
                        Case 50
                            Return _Resources(36)
                        Case 55
                            Return _Resources(37)
                        Case 60
                            Return _Resources(38)
                        Case 62
                            Return _Resources(39)
                        Case 63
                            Return _Resources(40)
                        Case 65
                            Return _Resources(41)
                        Case 70
                            Return _Resources(42)
                        Case 75
                            Return _Resources(43)
                        Case 80
                            Return _Resources(44)
                        Case 85
                            Return _Resources(45)
                        Case 90
                            Return _Resources(46)
                        Case 92
                            Return _Resources(47)
                        Case 95
                            Return _Resources(48)
                        Case 100
                            Return _Resources(49)
                        Case 101
                            Return _Resources(50)
                        Case 103
                            Return _Resources(51)
                        Case 105
                            Return _Resources(52)
                        Case 110
                            Return _Resources(53)
                        Case 115
                            Return _Resources(54)
                        Case 116
                            Return _Resources(55)
                        Case 118
                            Return _Resources(56)
                        Case 120
                            Return _Resources(57)
                        Case 122
                            Return _Resources(58)
                        Case 125
                            Return _Resources(59)
                        Case 130
                            Return _Resources(60)
                        Case 131
                            Return _Resources(61)
                        Case 135
                            Return _Resources(62)
                        Case 150
                            Return _Resources(63)
                        Case 151
                            Return _Resources(64)
                        Case 152
                            Return _Resources(65)
                        Case 153
                            Return _Resources(66)
                        Case 154
                            Return _Resources(67)
                        Case 200
                            Return _Resources(68)
                        Case 201
                            Return _Resources(69)
                        Case 202
                            Return _Resources(70)
                        Case Else
                            Return xHexTag()
                    End Select
                Case IPTCRecord.NewsPhoto
                    Select Case Tag
                        Case 0
                            Return _Resources(71)
                        Case 10
                            Return _Resources(72)
                        Case 20
                            Return _Resources(73)
                        Case 30
                            Return _Resources(74)
                        Case 40
                            Return _Resources(75)
                        Case 50
                            Return _Resources(76)
                        Case 55
                            Return _Resources(77)
                        Case 60
                            Return _Resources(78)
                        Case 64
                            Return _Resources(79)
                        Case 65
                            Return _Resources(80)
                        Case 66
                            Return _Resources(81)
                        Case 70
                            Return _Resources(82)
                        Case 80
                            Return _Resources(83)
                        Case 84
                            Return _Resources(84)
                        Case 85
                            Return _Resources(85)
                        Case 86
                            Return _Resources(86)
                        Case 90
                            Return _Resources(87)
                        Case 100
                            Return _Resources(88)
                        Case 102
                            Return _Resources(89)
                        Case 110
                            Return _Resources(90)
                        Case 120
                            Return _Resources(91)
                        Case 125
                            Return _Resources(92)
                        Case 130
                            Return _Resources(93)
                        Case 135
                            Return _Resources(94)
                        Case 140
                            Return _Resources(95)
                        Case 145
                            Return _Resources(96)
                        Case Else
                            Return xHexTag()
                    End Select
                Case IPTCRecord.PreObject
                    Select Case Tag
                        Case 0
                            Return _Resources(97)
                        Case 10
                            Return _Resources(98)
                        Case 20
                            Return _Resources(99)
                        Case 90
                            Return _Resources(100)
                        Case 95
                            Return _Resources(101)
                        Case Else
                            Return xHexTag()
                    End Select
                Case IPTCRecord.Object
                    Select Case Tag
                        Case 0
                            Return _Resources(102)
                        Case 10
                            Return _Resources(103)
                        Case Else
                            Return xHexTag()
                    End Select
                Case IPTCRecord.PostObject
                    Select Case Tag
                        Case 0
                            Return _Resources(104)
                        Case 10
                            Return _Resources(105)
                        Case Else
                            Return xHexTag()
                    End Select
                Case Else
                    Return xHexTag()
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Formats the record and tag as two uppercase hex digits each. Both are Bytes, so the result
    ''' is always four characters. For example, record value 2 and tag 25 give "0219".
    ''' </summary>
    Public Function xHexTag() As String
        ' The narrowing to Byte is what lets "X2" produce exactly two digits for the record.
        Dim bSection As Byte = Section
        Return bSection.ToString("X2") + Tag.ToString("X2")
    End Function

    ''' <summary>
    ''' Gives the same code without an instance, for tags that have no object yet. Keep its format
    ''' in step with the instance version so both spellings of a tag match.
    ''' </summary>
    Public Shared Function xHexTag(Section As IPTCRecord, Tag As Byte) As String
        Dim bSection As Byte = Section
        Return bSection.ToString("X2") + Tag.ToString("X2")
    End Function

    ''' <summary>
    ''' Returns the stored size of the tag: fixed overhead plus value bytes. mv_Value must be set
    ''' before this is called, because reading Count on Nothing throws.
    ''' </summary>
    Public Function Length() As Integer
        Select Case ExtendedLength
            Case 0
                ' Short form adds 5 fixed bytes. For example, a 10-byte value gives 15.
                Return 5 + mv_Value.Count
            Case Else
                ' Integer division rounds the count down to a whole multiple of ExtendedLength
                ' before 7 fixed bytes are added. For example, with 10 value bytes and
                ' ExtendedLength 4, the result is 7 + 2 * 4 = 15. The Case 0 branch above keeps
                ' the divisor from ever being zero here.
                Return 7 + (mv_Value.Count \ ExtendedLength) * ExtendedLength
        End Select
    End Function
End Class
