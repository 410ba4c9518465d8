' Builds a table from an embedded XML resource that pairs IANA time zone names with Windows time
' zone IDs and territories, then answers lookups by IANA name. The table is loaded once, through
' the shared field initializer, which also fills the two version fields. Each lookup compares the
' string hash of the requested name with the hash stored in each entry and takes the first match.
' It keeps the last requested hash and its answer in Static locals, so repeating a query skips the
' search.
Imports System.Xml

Namespace RenraRia.TimeZones.Converter
Public Class IANA_Windows

    ''' <summary>
    ''' One row per IANA name; HashCode holds that name's string hash and is the only value the
    ''' lookups compare.
    ''' </summary>
    Private Class MapEntry
        Public ID As String
        Public IANA As String
        Public Territory As String
        Public HashCode As Integer
        Public Overrides Function GetHashCode() As Integer
            Return Me.HashCode
        End Function
    End Class
    Private Shared _WindowsVersion As String
    Private Shared _IANAVersion As String
    ''' <summary>
    ''' Runs at type initialization; the two version fields above have no initializers, so the
    ''' values LoadMapList writes through ByRef are kept.
    ''' </summary>
    Private Shared _MapList As List(Of MapEntry) = IANA_Windows.LoadMapList(_WindowsVersion, _IANAVersion)
    Private Shared Function LoadMapList(ByRef v As String, ByRef s As String) As List(Of MapEntry)
        Dim mt As New List(Of MapEntry)
        Dim m As New Xml.XmlDocument
        Try
            m.LoadXml(My.Resources.TimeZoneTranslationInfo)
        Catch exc As Exception
            MsgBox(exc.Message)
            Debugger.Break()
        End Try
        With m.GetElementsByTagName(qi.gdo(""))(0)
            s = .Attributes(qi.gdo("")).Value
            v = .Attributes(qi.gdo("")).Value
        End With
        Dim nl As XmlNodeList = m.GetElementsByTagName(qi.gdo(""))
        m = Nothing
        For Each nd As XmlElement In nl
            ' An element may list several IANA names separated by spaces; each becomes its own
            ' entry with the same ID and territory, so "A B" yields two entries.
            Dim iana() As String = nd.Attributes(qi.gdo("pźɲͤ")).Value.Split(" "c)
            For i As Integer = 0 To iana.GetUpperBound(0)
                Dim g As New MapEntry With {
                    .IANA = iana(i),
                    .ID = nd.Attributes(qi.gdo("jŰɫͧѳ")).Value,
                    .Territory = nd.Attributes(qi.gdo("")).Value
                }
                g.HashCode = g.IANA.GetHashCode
                mt.Add(g)
            Next
        Next
        mt.TrimExcess()
        Return mt
    End Function

    Public Shared Function TimeZoneInfo(ByVal iana As String) As System.TimeZoneInfo
        Static hash As Integer = qi.gdo("").GetHashCode
        Static tzi As System.TimeZoneInfo = Nothing

        If iana Is Nothing Then Return Nothing
        Dim newHash As Integer = iana.GetHashCode
        ' A repeat of the last requested name returns the cached zone, including a cached Nothing
        ' after a miss.
        If newHash = hash Then Return tzi
        hash = newHash
        tzi = Nothing
        Dim pos As Integer = IANA_Windows._MapList.FindIndex(Function(g As MapEntry) (newHash = g.HashCode))
        If pos >= 0 Then
            Try
                ' FindSystemTimeZoneById throws if the Windows ID is not present on the machine;
                ' the exception is swallowed and Nothing is returned, leaving tzi Nothing for
                ' later repeats.
                tzi = System.TimeZoneInfo.FindSystemTimeZoneById(IANA_Windows._MapList(pos).ID)
                Return tzi
            Catch exc As Exception
            End Try
        End If
        Return Nothing
    End Function
    Public Shared Function Territory(ByVal iana As String) As String
        Static hash As Integer = qi.gdo("").GetHashCode
        Static tzi As String = qi.gdo("")

        If iana Is Nothing Then Return qi.gdo("")
        Dim newHash As Integer = iana.GetHashCode
        If newHash = hash Then Return tzi
        hash = newHash
        tzi = qi.gdo("")
        ' Same hash-only, first-match search as TimeZoneInfo.
        Dim pos As Integer = IANA_Windows._MapList.FindIndex(Function(g As MapEntry) (newHash = g.HashCode))
        If pos >= 0 Then
            Try
                tzi = IANA_Windows._MapList(pos).Territory
                Return tzi
            Catch exc As Exception
            End Try
        End If
        Return Nothing
    End Function

    Public Shared Function TimeZoneInfoID(ByVal iana As String) As String
        Static hash As Integer = qi.gdo("").GetHashCode
        Static tzi As String = qi.gdo("")

        If iana Is Nothing Then Return qi.gdo("")
        Dim newHash As Integer = iana.GetHashCode
        If newHash = hash Then Return tzi
        hash = newHash
        tzi = qi.gdo("")
        Dim pos As Integer = IANA_Windows._MapList.FindIndex(Function(g As MapEntry) (newHash = g.HashCode))
        If pos >= 0 Then
            Try
                tzi = IANA_Windows._MapList(pos).ID
                Return tzi
            Catch exc As Exception
            End Try
        End If
        Return Nothing
    End Function

    Public Shared Function GetUTCDateTime(dt As DateTime, iana As String) As Types.UTCDateTime
        Try
            ' An unknown name makes TimeZoneInfo return Nothing, so the call throws and the catch
            ' returns Nothing; otherwise the offset at dt is passed as TimeSpan text, e.g.
            ' "-05:00:00".
            Return New Types.UTCDateTime(dt, IANA_Windows.TimeZoneInfo(iana).GetUtcOffset(dt).ToString())
        Catch exc As Exception
            Return Nothing
        End Try
    End Function

End Class
End Namespace
