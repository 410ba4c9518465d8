Partial Class CopyCard
    Inherits System.Windows.Forms.Form

    Public Shared Function GetLocalResources(ByVal sResourceFile As String, ByRef sLanguage As String) As String()
        Dim sResult As String()

        ' The first two characters of sResourceFile pick one of two tables. A name shorter than
        ' two characters is compared whole, because Strings.Left then returns the entire string.
        ' Any name that does not match gets the Else table.
        If Strings.Left(sResourceFile, 2) = qi.gdo("") Then
            ' Both tables have the same layout. The rows hold 5, 5, 5, 1 and 4 entries, followed
            ' by eight rows of five, which gives sixty entries. That matches the sixty
            ' ResourceIndex members in declaration order, so callers can index the result with an
            ' enum value. Entry fifteen is built from two parts joined by the platform directory
            ' separator. Adding or removing an entry shifts every later index.
            sResult = New String() {
                qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                qi.gdo("") & System.IO.Path.DirectorySeparatorChar & qi.gdo(""),
                qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo("")}
            ' sLanguage is passed ByRef. Callers that pass the literal Nothing discard this value,
            ' while callers that pass a field receive the table's culture name in it.
            sLanguage = qi.gdo("")
        Else
            sResult = New String() {
                qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                qi.gdo("") & System.IO.Path.DirectorySeparatorChar & qi.gdo(""),
                qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo("")}
            sLanguage = qi.gdo("")
        End If

        Return sResult
    End Function

End Class
