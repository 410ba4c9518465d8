Namespace RenraRia.Picture.ColorProfile

    ''' <summary>
    ''' One record of a multiLocalizedUnicodeType ('mluc'): language and country code and the UTF-16BE text
    ''' that its offset (from the start of the tag) and length point at.
    ''' </summary>
    Public Class MultiLocalizedUnicodeEntry
        Public Language As String = ""
        Public Country As String = ""
        Public Value As String = ""

        Public Sub New()
        End Sub

        Public Sub New(Data As Binary, RecordOffset As Integer, TagOffset As Integer)
            Language = Data.getASCIIZ(RecordOffset, 2)
            Country = Data.getASCIIZ(RecordOffset + 2, 2)
            Dim Length As Integer = Data.getInteger(RecordOffset + 4)
            Dim Offset As Integer = TagOffset + Data.getInteger(RecordOffset + 8)
            If Length > 0 AndAlso Offset >= 0 AndAlso CLng(Offset) + Length <= Data.Count Then
                Value = System.Text.Encoding.BigEndianUnicode.GetString(Data.getByteArray(Offset, Length)).TrimEnd(ControlChars.NullChar)
            End If
        End Sub
    End Class

    ''' <summary>
    ''' A profile description embedded in a 'pseq' tag: a multiLocalizedUnicodeType ('mluc') or, in version 2
    ''' profiles, a textDescriptionType ('desc').
    ''' </summary>
    Public Class MultiLocalizedUnicodeType
        Public Entries As New List(Of MultiLocalizedUnicodeEntry)

        ''' <summary>
        ''' Reads the embedded tag at Offset and returns the offset behind it.
        ''' </summary>
        Public Function ReadEntries(Data As Binary, Offset As Integer) As Integer
            If Offset + 12 > Data.Count Then Return Data.Count
            Select Case Data.getASCIIZ(Offset, 4)
                Case ICCTagType.mluc
                    Dim Count As Integer = Data.getInteger(Offset + 8)
                    Dim Size As Integer = Data.getInteger(Offset + 12)
                    Dim EndPos As Long = Offset + 16L + CLng(Count) * Size
                    For i As Integer = 0 To Count - 1
                        Dim r As Integer = Offset + 16 + i * Size
                        If r + 12 > Data.Count Then Exit For
                        Entries.Add(New MultiLocalizedUnicodeEntry(Data, r, Offset))
                        EndPos = Math.Max(EndPos, CLng(Offset) + Data.getInteger(r + 8) + Data.getInteger(r + 4))
                    Next
                    Return CInt(Math.Min(EndPos, Data.Count))
                Case ICCTagType.desc
                    Dim n As Integer = Data.getInteger(Offset + 8)
                    Dim Entry As New MultiLocalizedUnicodeEntry With {.Value = Data.getASCIIZ(Offset + 12, n)}
                    Entries.Add(Entry)
                    Dim o As Long = Offset + 12L + n + 4
                    If o + 4 > Data.Count Then Return Data.Count
                    Dim u As Integer = Data.getInteger(CInt(o))
                    Return CInt(Math.Min(o + 4 + 2L * u + 3 + 67, Data.Count))
                Case Else
                    Return Data.Count
            End Select
        End Function

        Public Function DefaultDescription() As String
            If Entries.Count = 0 Then Return ""
            Return Entries(0).Value
        End Function
    End Class

    ''' <summary>
    ''' Element signatures of a multiProcessElementsType ('mpet').
    ''' </summary>
    Public Class MultiProcessElements
        Public Const bACS As String = "bACS"
        Public Const eACS As String = "eACS"
        Public Const bCSs As String = "bCSs"
        Public Const eCSs As String = "eCSs"
        Public Const matf As String = "matf"
        Public Const CLUT As String = "clut"
        Public Const IEnt As String = "IEnt"
        Public Const OEnt As String = "OEnt"
    End Class

End Namespace
