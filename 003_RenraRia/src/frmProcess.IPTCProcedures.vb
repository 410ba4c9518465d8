Imports System.Drawing
Imports System.IO
Imports Accord.Imaging
Imports RenraRia.Picture.XMP

Partial Public Class frmProcess
    Inherits System.Windows.Forms.Form


    '===================================================================================================================================================================================
    ' - This file is for code related to handling IPTC data.
    '===================================================================================================================================================================================


#Region " Local Variables "

#End Region

#Region " IPTC Procedures "

    ''' <summary>
    ''' Deletes every Keywords dataset in sourceIPTC whose text equals an entry of removeKeywords,
    ''' ignoring case with an ordinal comparison. Returns True if at least one delete reported
    ''' success. It returns False at once for a missing IPTC object, a missing list or no keyword
    ''' tags, so False means either nothing to do or nothing removed.
    ''' </summary>
    Public Function ClearIPTCFromKeywords(ByVal sourceIPTC As IPTC, ByVal removeKeywords As IEnumerable(Of String)) As Boolean

        If sourceIPTC Is Nothing Then Return False
        If (removeKeywords Is Nothing) Then Return False

        ' The keyword tags are read into an array once, before the loop, so the loop bound does
        ' not change while tags are deleted from sourceIPTC.
        Dim tagKeywords() As IPTCTag = sourceIPTC.Tag(IPTCApplicationTag.Keywords)
        If (tagKeywords.Length = 0) Then Return False

        Dim removedKeywords As Boolean = False

        For i As Integer = 0 To tagKeywords.GetUpperBound(0)

            Dim keyword As String = tagKeywords(i).BinaryValue.getASCIIZ(0, 0)

            For Each removeKeyword As String In removeKeywords

                ' Exit For leaves only the inner loop after the first match. A tag is therefore
                ' deleted at most once, even if removeKeywords lists the same word twice in
                ' different case.
                If (removeKeyword.Equals(keyword, StringComparison.OrdinalIgnoreCase)) Then
                    ' Or keeps removedKeywords True once any delete has succeeded; a later failing
                    ' delete does not reset it.
                    removedKeywords = removedKeywords Or sourceIPTC.TagDelete(tagKeywords(i))
                    Exit For
                End If

            Next

        Next

        Return removedKeywords

    End Function


    ' This function allows the replacement of text in an output file path using variables.

    Public Function ReplaceTagVarsMWGRegion(ByVal outputPath As String, ByVal region As MWGRegion) As String

        If (String.IsNullOrWhiteSpace(outputPath)) Then Return String.Empty
        If (region Is Nothing) Then Return outputPath

        ' Splitting on % puts the variable names at odd indexes. For example,
        ' "C:\%name%_%type%.jpg" gives {"C:\", "name", "_", "type", ".jpg"}, so the loop visits
        ' indexes 1 and 3, and literal text at even indexes is copied unchanged.
        Dim rsString As String() = outputPath.Split("%"c)

        'Loop through the array to identify the replaceable variables..
        For i As Integer = 1 To rsString.GetUpperBound(0) Step 2

            ' Names match case-insensitively through ToLower. Text values that are Nothing become
            ' empty strings, while type uses the enum member's name.
            Select Case rsString(i).ToLower
                Case "title" : rsString(i) = EliminateNothingInString(region.Title)
                Case "name" : rsString(i) = EliminateNothingInString(region.Name)
                Case "barcodevalue" : rsString(i) = EliminateNothingInString(region.BarCodeValue)
                Case "type" : rsString(i) = region.Type.ToString()
                ' label takes the first non-empty value of Name, Title and BarCodeValue, then
                ' falls back to the region type. A region with no name and the title "Dog" gives
                ' "Dog".
                Case "label"

                    If (String.IsNullOrEmpty(region.Name)) Then

                        If (String.IsNullOrEmpty(region.Title)) Then

                            If (String.IsNullOrEmpty(region.BarCodeValue)) Then
                                rsString(i) = region.Type.ToString()
                            Else
                                rsString(i) = region.BarCodeValue
                            End If

                        Else
                            rsString(i) = region.Title
                        End If

                    Else
                        rsString(i) = region.Name
                    End If

                ' Unknown names are written back in $name$ form. When the last odd piece had no
                ' closing %, only a leading $ is added: "a%b" splits into {"a","b"} and comes out
                ' as "a$b".
                Case Else

                    If (i = rsString.GetUpperBound(0)) Then
                        rsString(i) = "$" & rsString(i)
                    Else
                        rsString(i) = "$" & rsString(i) & "$"
                    End If

            End Select

        Next

        ' Joining with an empty separator drops the % signs around every variable that was
        ' replaced.
        Return String.Join(String.Empty, rsString)

    End Function


    ' This function is used to eliminate null items in text assigned to variables.

    Public Function EliminateNothingInString(ByVal inString As String) As String

        ' VB compares a string with Nothing as if Nothing were "", so both Nothing and "" take the
        ' first branch; either way the caller gets String.Empty.
        Select Case inString
            Case Nothing : Return String.Empty
            Case Else : Return inString
        End Select

    End Function


    ''' <summary>
    ''' Compares its argument with the form field mv_FindArrayString, ignoring case under the
    ''' current culture. Its one-string Boolean signature fits a Predicate(Of String).
    ''' </summary>
    Private Function EqualsFindArrayString(ByVal inString As String) As Boolean

        EqualsFindArrayString = mv_FindArrayString.Equals(inString, StringComparison.CurrentCultureIgnoreCase)

    End Function


#End Region

End Class
