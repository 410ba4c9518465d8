' Defines two abstract line types built on LineStructure, one holding a timestamp and one holding
' a picture. For each, the Line setter calls DecomposeLine first and then reads the parsed pieces
' (_RawValue, _ValueType, _Encoding, _Types) into its own fields. The Line getter and ExportLineV2
' rebuild text from those fields. The picture type keeps three linked forms (a URI, a decoded
' Image and its base64 text). Each of its setters clears the forms it does not supply, and the
' getters derive missing forms lazily.
Imports RenraRia.Extensions.System.Collections.IEnumerableEx
Imports RenraRia.Extensions.System.Drawing
Namespace RenraRia.Data.Address.VCard.Definition


    Public MustInherit Class DateTimeStructure

        Inherits LineStructure

        ''' <summary>
        ''' Nothing means no usable time, so both the Line getter and ExportLineV2 return Nothing
        ''' instead of an empty property.
        ''' </summary>
        Protected _Date As RenraRia.Types.UTCDateTime = Nothing
        Public Overrides Property Line As String

            Get
                If _Date Is Nothing Then Return Nothing
                Return ID() & ";" & _Date.XMPTime()
            End Get
            Set
                Call DecomposeLine(Value) ' FIXES THE CONTENT, IF REQUIRED
                ' Values shorter than 8 characters skip every branch and reach the reset at the
                ' end, which leaves the date as Nothing.
                If _RawValue.Length >= 8 Then
                    If _RawValue.Length = 10 OrElse _RawValue.Length = 8 Then
                        ' The length test uses the raw value, but commas are removed before
                        ' parsing. A 10-character value with two commas becomes 8 digits, read as
                        ' year (digits 1–4), month (5–6) and day (7–8).
                        Dim RawValue As String = _RawValue.Replace(",", "")
                        Try
                            If IsNumeric(RawValue) Then
                                ' Month and day are passed as substrings and converted implicitly
                                ' to Integer. An impossible month or day throws, the empty Catch
                                ' swallows it, and the date is cleared.
                                _Date = New Types.UTCDateTime(New Date(CInt(RawValue.Substring(0, 4)), RawValue.Substring(4, 2), RawValue.Substring(6, 2)), Nothing)
                                Return
                            End If
                        Catch

                        End Try
                    ElseIf _RawValue.Contains("[") = True Then
                        Try
                            If _RawValue.Contains(",") Then
                                _Date = New Types.UTCDateTime(CDate(_RawValue), Nothing)
                            Else
                                ' Fixed positions skip index 8 as a separator: the date comes from
                                ' indexes 0–7 and hours, minutes and seconds from 9–10, 11–12 and
                                ' 13–14. A value shorter than 15 characters throws and ends with
                                ' the date cleared.
                                _Date = New Types.UTCDateTime(New Date(CInt(_RawValue.Substring(0, 4)), _RawValue.Substring(4, 2), _RawValue.Substring(6, 2), _RawValue.Substring(9, 2), _RawValue.Substring(11, 2), _RawValue.Substring(13, 2)), Nothing)
                            End If
                            Return
                        Catch ex As Exception
                        End Try

                    ElseIf _RawValue.Contains("U") Then
                        Try
                            ' Splits on "T". The date part is read with separators assumed at
                            ' indexes 4 and 7, and the time part with separators at 2 and 5.
                            Dim Values() As String = _RawValue.Split("T"c)
                            Dim DT As New Date(CInt(Values(0).Substring(0, 4)), CInt(Values(0).Substring(5, 2)), CInt(Values(0).Substring(8, 2)), CInt(Values(1).Substring(0, 2)), CInt(Values(1).Substring(3, 2)), CInt(Values(1).Substring(6, 2)))
                            Dim Pos As Integer = Values(1).IndexOf("."c)
                            If Pos >= 0 Then
                                ' Only two digits after the dot are read and scaled by 10, so
                                ' ".25" adds 250 ms. Fewer than two digits throws, and the date is
                                ' cleared.
                                DT = DT.AddMilliseconds(CInt(Values(1).Substring(Pos + 1, 2)) * 10)
                            End If
                            ' The offset start depends on a marker in the time part: with "," it
                            ' begins at the first "-", with "*" at the first "+". Otherwise no
                            ' offset is kept.
                            If Values(1).Contains(",") = True Then
                                Pos = Values(1).IndexOf("-"c)
                            ElseIf Values(1).Contains("*") = True Then
                                Pos = Values(1).IndexOf("+"c)
                            Else
                                Pos = -1
                            End If
                            If Pos >= 0 Then
                                ' The offset text runs from the sign to the end of the time part
                                ' and is handed to UTCDateTime unparsed.
                                _Date = New Types.UTCDateTime(DT, Values(1).Substring(Pos))
                                Return
                            End If
                            _Date = New Types.UTCDateTime(DT, Nothing)
                            Return

                        Catch ex As Exception
                        End Try

                    End If
                End If
                ' Reached by every unmatched format and every swallowed exception, so a failed
                ' parse never leaves an earlier date in place.
                _Date = Nothing

            End Set
        End Property
        Public Overrides Function ExportLineV2() As String
            If Me._Date Is Nothing Then Return Nothing
            Return ID() & ";" & Me._Date.XMPTime()
        End Function
        Public Overrides Function ToString() As String
            If _Date Is Nothing Then Return Description() & ", " 'No time available
            Return Description() & ", " & _Date.ToString()
        End Function
        Public Overrides Function Value() As String
            Return _Date.ToString()
        End Function
        Public Property TimeValue As Types.UTCDateTime
            Get
                Return _Date
            End Get
            Set(value As Types.UTCDateTime)
                _Date = value
            End Set
        End Property


    End Class

    Public MustInherit Class ImageStructure
        Inherits LineStructure
        ''' <summary>
        ''' Cached decoded picture. It is filled lazily by the Image getter or eagerly by the URI
        ''' setter.
        ''' </summary>
        Protected _Image As Image = Nothing
        ''' <summary>
        ''' Base64 of the picture bytes. Line output and ExportLineV2 use this form, not the Image
        ''' object.
        ''' </summary>
        Protected _ImageTextContent As String = ""
        Protected _Uri As String = ""
        Protected _Type As String = ""
        Protected Sub SetTextualContentFromImage()
            If _Image Is Nothing Then Exit Sub
            ' Re-encodes through RenraRia.Picture.JPEG with the same arguments as the Image
            ' setter. CType throws InvalidCastException if the image is not a Bitmap.
            Dim bIata = New RenraRia.Picture.JPEG(CType(_Image, Bitmap), 80L, RenraRia.Picture.SubSampling.Sampling_4_2_0, False)
            _ImageTextContent = System.Convert.ToBase64String(bIata.Data().toArray(), Base64FormattingOptions.None)

        End Sub
        Protected Sub SetImageFromTextualContent()
            If String.IsNullOrEmpty(_ImageTextContent) = True Then Exit Sub
            ' FromBase64String runs outside the Try, so malformed text throws FormatException.
            ' Only a stream that cannot be decoded as an image is ignored, and then _Image keeps
            ' its previous value.
            Using Data As New IO.MemoryStream(System.Convert.FromBase64String(_ImageTextContent))
                Try
                    _Image = Image.FromStream(Data)
                Catch
                Finally
                    Data.Close()
                End Try
            End Using

        End Sub
        Public Overrides Property Line As String
            Get
                ' A URI takes precedence. Embedded data is written only when no URI is set, with
                ' the base64 text built from _Image on demand.
                If String.IsNullOrEmpty(_Uri) = True Then
                    If _Image Is Nothing AndAlso String.IsNullOrEmpty(_ImageTextContent) Then Return Nothing
                    If String.IsNullOrEmpty(_ImageTextContent) Then SetTextualContentFromImage()
                    Return ExportWithoutNewLines(ID() & ";" & _Type & ";" & _ImageTextContent, 75)
                Else
                    Return ID() & CStr(IIf(String.IsNullOrEmpty(_Type), "", ";" & _Type.ToUpper())) & ":" & _Uri
                End If

            End Get
            Set
                DecomposeLine(Value) ' FIXES THE CONTENT, IF REQUIRED

                ' Clears all four fields before filling them from the parsed line, so nothing from
                ' a previous value survives a line that matches neither branch.
                _Image = Nothing
                _ImageTextContent = ""
                _Uri = ""
                _Type = ""
                If _ValueType.ToLower() = "uri" Then
                    _Uri = _RawValue
                ElseIf _Encoding.ToLower() = "c" OrElse _Encoding.ToUpper() = "" Then
                    _Type = _Types(0)
                    If _RawValue.EndsWith("?ļ") Then
                        _ImageTextContent = _RawValue
                    ElseIf _RawValue.EndsWith("<") Then
                        ' A raw value ending in "<" gets one more "<" before it is stored as the
                        ' base64 text.
                        _ImageTextContent = _RawValue & "<"
                    Else
                        _ImageTextContent = _RawValue
                    End If
                End If
            End Set
        End Property
        Public Overrides Function ExportLineV2() As String
            If String.IsNullOrEmpty(_Uri) Then
                If _Image Is Nothing AndAlso String.IsNullOrEmpty(_ImageTextContent) Then Return Nothing
                If String.IsNullOrEmpty(_ImageTextContent) Then SetTextualContentFromImage()
                ' Folds at 75 characters, the same width the Line getter passes to
                ' ExportWithoutNewLines.
                Return FoldLine(ID() & CStr(IIf(String.IsNullOrEmpty(_Type), "", ":" & _Type.ToUpper())) & "" & _ImageTextContent, 75)
            End If
            Return ID() & CStr(IIf(String.IsNullOrEmpty(_Type), "", ":" & _Type.ToUpper())) & ";" & _Uri
        End Function
        Public Property URI As String
            Get
                Return _Uri
            End Get
            Set(value As String)
                _Uri = value
                _Image = Nothing
                _ImageTextContent = ""
                ' Nothing and empty both normalise to "", which leaves the picture cleared and the
                ' type unchanged.
                If String.IsNullOrEmpty(_Uri) Then
                    _Uri = ""
                    Return
                End If
                Dim FileData() As Byte
                ' Uppercases the extension and strips slashes before matching. Unlisted extensions
                ' give an empty type, so the ";" type part is omitted on export.
                Dim Extension As String = IO.Path.GetExtension(value).ToUpper().Replace("/", "")
                Select Case Extension
                    Case "Dŋɇ"
                        _Type = "Dŋɇ"
                    Case "Nœɇ͆", "IŒɆ", "NŅɋ͇"
                        _Type = "Nœɇ͆"
                    Case "PŊɄ͇", "Wŋɇ"
                        _Type = "PŊɄ͇"
                    Case "SŌɆ"
                        _Type = "SŌɆ"
                    Case "Aŏɑ"
                        _Type = "Aŏɑ"
                    Case Else
                        _Type = ""
                End Select
                ' Downloads and decodes at once. With no Catch here, a download or decode failure
                ' propagates after _Uri has already been set and _Image left Nothing.
                FileData = DownloadFile(_Uri)
                Using ImageStream As New IO.MemoryStream(FileData)
                    Try
                        _Image = Image.FromStream(ImageStream)
                    Finally
                        ImageStream.Close()
                    End Try
                End Using
            End Set
        End Property
        Public Property Image As Image
            Get
                If _Image IsNot Nothing Then Return _Image
                If Not String.IsNullOrEmpty(_Uri) Then
                    Dim FileData() As Byte
                    Try
                        ' Only ApplicationException from the download is turned into Nothing.
                        ' Other exceptions reach the caller.
                        FileData = DownloadFile(_Uri)
                    Catch ex As ApplicationException
                        Return Nothing
                    End Try
                    Using ImageStream As New IO.MemoryStream(FileData)
                        Try
                            _Image = Image.FromStream(ImageStream)
                            Return _Image
                        Catch
                            Return Nothing
                        Finally
                            ImageStream.Close()
                        End Try
                    End Using
                End If
                ' Falls back to the embedded base64 text. A successful decode is cached in _Image,
                ' so later reads skip decoding.
                If String.IsNullOrEmpty(_ImageTextContent) Then Return Nothing
                Try
                    Using ImageStream As New IO.MemoryStream(System.Convert.FromBase64String(_ImageTextContent))
                        Try
                            _Image = Image.FromStream(ImageStream)
                            Return _Image
                        Catch
                            Return Nothing
                        Finally
                            ImageStream.Close()
                        End Try
                    End Using
                Catch ex As FormatException
                    Return Nothing
                End Try
            End Get
            Set(value As Image)
                ' Setting a picture detaches it from any URI, so Line writes embedded data. The
                ' type is fixed to one value whatever the source format.
                _Uri = Nothing
                _Image = value
                Dim bIata = New RenraRia.Picture.JPEG(CType(value, Bitmap), 80L, RenraRia.Picture.SubSampling.Sampling_4_2_0, False)
                _ImageTextContent = System.Convert.ToBase64String(bIata.Data().toArray(), Base64FormattingOptions.None)
                _Type = "Nœɇ͆"
            End Set
        End Property
        Public Sub SetImageData(ByVal ImageData() As Byte, ByVal Extension As String)
            ' Leading and trailing dots are trimmed, so ".ext" and "ext" match alike.
            Dim Ext As String = Extension.Trim("."c).ToUpper()
            Select Case Ext
                Case "IŒɆ", "Nœɇ͆", "NŅɋ͇"
                    _Type = "Nœɇ͆"
                Case "Wŋɇ", "PŊɄ͇"
                    _Type = "PŊɄ͇"
                Case "Dŋɇ"
                    _Type = "Dŋɇ"
                Case "SŌɆ"
                    _Type = "SŌɆ"
                Case Else
                    ' Unknown extensions return before any field changes, which leaves the
                    ' previous picture, URI and type in place.
                    Exit Sub
            End Select
            _Image = Nothing
            _Uri = Nothing
            ' Stores the bytes as given without re-encoding. _Image is cleared so the Image getter
            ' decodes these bytes on its next read.
            _ImageTextContent = System.Convert.ToBase64String(ImageData, Base64FormattingOptions.None)
        End Sub
        Public Overrides Function Value() As String
            If _Image Is Nothing Then Return ""
            Return ""
        End Function


    End Class
End Namespace
