' Reads, replaces and removes the XMP and IPTC metadata held in the picture's chunks, and exposes
' a few picture properties. XMP text lives in one text chunk tracked by _XMP. IPTC data lives in
' either a binary chunk (_IPTCChunk) or a compressed hex text chunk (_IPTCChunkCompatible). When
' ConvertExifIPTC2XMP is on, IPTC is read from and written into the XMP packet instead. Every
' setter deletes the old chunk before adding a new one, so at most one chunk of each kind is
' tracked at a time.
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports System.Text

Imports RenraRia.Picture.XMP

Namespace RenraRia.Picture
    Partial Public Class PNG
        Implements MetaPicture

        ' Header
        ' Chunks

#Region "RenraRia - additional code"

        ''' <summary>
        ''' The returned Binary's character set follows the chunk kind: UTF8 for
        ''' ChunkTextInternationalValue and Default for ChunkTextValue. Any other chunk name falls
        ''' through and gives Nothing.
        ''' </summary>
        Public Property XMPDataEx As Binary
            Get
                If _XMP IsNot Nothing Then
                    Select Case _XMP.Name
                        Case "mŗɚ͵"
                            Return New Binary(DirectCast(_XMP.Value, ChunkTextInternationalValue).Value, "OŌ", "[ŏɑ", BinaryCharSet.UTF8, -1)
                        Case "pśɏ͑"
                            Return New Binary(DirectCast(_XMP.Value, ChunkTextValue).Value, "OŌ", "[ŏɑ", BinaryCharSet.Default, -1)
                    End Select
                End If
                Return Nothing
            End Get
            Set(value As Binary)
                ' The old chunk is dropped first, so assigning Nothing only removes the XMP.
                If _XMP IsNot Nothing Then
                    Me.DeleteChunk(Me._XMP)
                    _XMP = Nothing
                End If
                If value IsNot Nothing Then
                    ' The value is forced to UTF8 before getASCIIZ, so new XMP is always stored as
                    ' a compressed ChunkTextInternationalValue with an empty Name.
                    value.CharSet = BinaryCharSet.UTF8
                    Dim itxt As New ChunkTextInternationalValue With {.Name = "", .Value = value.getASCIIZ(0, 0), .IsCompressed = True}
                    _XMP = New Chunk("mŗɚ͵", itxt.Data(), Nothing)
                    AddChunk(_XMP)
                End If
            End Set
        End Property

        Public Property XMPData As String
            Get
                If _XMP IsNot Nothing Then
                    Select Case _XMP.Name
                        Case "mŗɚ͵"
                            Return DirectCast(_XMP.Value, ChunkTextInternationalValue).Value
                        Case "pśɏ͑"
                            Return DirectCast(_XMP.Value, ChunkTextValue).Value
                    End Select
                End If
                Return Nothing
            End Get
            Set(value As String)
                If _XMP IsNot Nothing Then
                    Me.DeleteChunk(Me._XMP)
                    _XMP = Nothing
                End If
                ' An empty string is treated like Nothing, so it only deletes the existing XMP.
                If Not String.IsNullOrEmpty(value) Then
                    Dim itxt As New ChunkTextInternationalValue With {.Name = "", .Value = value, .IsCompressed = True}
                    _XMP = New Chunk("mŗɚ͵", itxt.Data(), Nothing)
                    AddChunk(_XMP)
                End If
            End Set
        End Property

        Public Function XMPDelete() As Boolean
            ' Returns False when the picture is not initialised or has no XMP, so callers can tell
            ' whether anything was removed.
            If _Init AndAlso _XMP IsNot Nothing Then
                DeleteChunk(_XMP)
                _XMP = Nothing
                Return True
            End If
            Return False
        End Function

        Public Function Init() As Boolean Implements MetaPicture.Init
            Return _Init
        End Function

        Public Function IPTCDelete() As Boolean
            ' Runs when either IPTC chunk kind is present, and clears both.
            If _Init AndAlso (_IPTCChunk IsNot Nothing OrElse _IPTCChunkCompatible IsNot Nothing) Then
                DeleteChunk(_IPTCChunk)
                DeleteChunk(_IPTCChunkCompatible)
                Me._IPTCChunk = Nothing
                _IPTCChunkCompatible = Nothing
                Return True
            End If
            Return False
        End Function

        Public Property IPTCData As Binary Implements MetaPicture.IPTCData
            Get
                ' Select Case True takes the first true case. A native IPTC chunk wins over the
                ' compatible chunk, and both win over IPTC derived from XMP.
                Select Case True
                    Case _IPTCChunk IsNot Nothing
                        Return DirectCast(_IPTCChunk.Value, ChunkBinaryMeta).MetaData
                    Case _IPTCChunkCompatible IsNot Nothing
                        Dim adobe As New Adobe8BIM
                        ' The compatible chunk's text is decoded from its hex profile back to 8BIM
                        ' bytes and then rewrapped by Adobe8BIM, reversing the setter's ExifTool
                        ' branch.
                        adobe.Set8BIM = New Binary(ConvertFromExifToolProfile(DirectCast(_IPTCChunkCompatible.Value, ChunkCompressedTextValue).Value), "OŌ", "Mœɖ͂", BinaryCharSet.Default, -1)
                        Return adobe.Data
                    Case ConvertExifIPTC2XMP AndAlso _XMP IsNot Nothing
                        ' The parsed XMP Document is cached in _XMPDoc, so later reads skip
                        ' re-parsing.
                        If Me._XMPDoc Is Nothing Then _XMPDoc = New Document(XMPData)
                        Dim conv As New ConvertToIPTC(_XMPDoc)
                        Dim iptcResult As IPTC = conv.Export()
                        Return iptcResult.Data
                End Select
                Return Nothing
            End Get
            Set(value As Binary)
                ' Both IPTC chunks are cleared first, so a Nothing or empty value with no
                ' conversion leaves the picture without IPTC.
                DeleteChunk(_IPTCChunk)
                DeleteChunk(_IPTCChunkCompatible)
                _IPTCChunk = Nothing
                _IPTCChunkCompatible = Nothing

                If _XMPDoc IsNot Nothing AndAlso ConvertExifIPTC2XMP Then
                    Dim xmpDoc As New Document(XMPData)
                    ' Merging goes into a fresh Document parsed from the current XMPData.
                    ' Delete(True) clears IPTC-derived entries, and Import adds the new ones only
                    ' for a non-empty value.
                    Dim conv As New ConvertFromIPTC(New IPTC(value, Nothing), xmpDoc.DataBase())
                    conv.Delete(True)
                    If value IsNot Nothing AndAlso value.Count > 0 Then
                        conv.Import(False, True, False)
                    End If
                    ' Writing through XMPData replaces the XMP chunk with the rebuilt packet.
                    XMPData = xmpDoc.BuildXMP(Optimize.Default, ChrW(8))
                ElseIf value IsNot Nothing Then
                    If value.Count = 0 Then Return

                    If ConvertExifIPTC2XMP Then
                        Dim xmpDoc As New Document(XMPData)
                        Dim conv As New ConvertFromIPTC(New IPTC(value, Nothing), xmpDoc.DataBase())
                        conv.Delete(True)
                        If value IsNot Nothing AndAlso value.Count > 0 Then
                            conv.Import(False, True, False)
                        End If
                        XMPData = xmpDoc.BuildXMP(Optimize.Default, ChrW(8))
                    Else
                        Select Case PNGSettings.PNGPrivateDataCompatibility
                            Case PNGSettings.PNGSettingsCompatibility.IxteRio
                                ' IxteRio mode stores the IPTC bytes as-is inside a
                                ' ChunkBinaryMeta with an empty name.
                                _IPTCChunk = New Chunk("fŮɖ͠", New ChunkBinaryMeta("", value).Data(), Nothing)
                                AddChunk(_IPTCChunk)
                            Case PNGSettings.PNGSettingsCompatibility.ExifTool
                                ' ExifTool mode wraps the value in 8BIM, then stores its bytes as
                                ' an ExifTool-style hex profile with an empty type inside a
                                ' compressed text chunk.
                                Dim adobe As New Adobe8BIM(4, 4)
                                adobe.Data = value
                                Me._IPTCChunkCompatible = New Chunk("~ŗɚ͵", New ChunkCompressedTextValue("", ConvertToExifToolProfile("", adobe.Data8BIM().toArray())).Data(), Nothing)
                                AddChunk(_IPTCChunkCompatible)
                        End Select
                    End If
                End If
            End Set
        End Property

        Public Shared Function ConvertToExifToolProfile(ByVal [type] As String, profile As Byte()) As String
            ' The capacity is only a size estimate covering two hex digits per byte, the header
            ' lines and the line breaks.
            Dim ReturnVal As New StringBuilder((profile.Length << 1) + 8 + [type].Length + 6 + ((profile.Length + 71) \ 18) + 2)

            ReturnVal.Append(ControlChars.Lf)
            ReturnVal.Append([type] & ControlChars.Lf)

            ' The length is right-aligned in eight characters. For example, 3 bytes give seven
            ' spaces then "3".
            ReturnVal.Append((Right(New String(" "c, 8) & profile.Length, 8)) & ControlChars.Lf)

            Dim nl As Integer = 0
            For i As Integer = 0 To profile.GetUpperBound(0)
                ReturnVal.Append(profile(i).ToString("X2"))
                nl += 1
                ' A line break follows every 36 bytes, which is 72 hex digits. For profile
                ' {1,2,255} with type "", the result is LF, LF, "       3", LF, "0102FF", LF.
                If (nl >= 36) Then
                    nl = 0
                    ReturnVal.Append(ControlChars.Lf)
                End If
            Next
            ReturnVal.Append(ControlChars.Lf)

            Return ReturnVal.ToString
        End Function

        Public Shared Function ConvertFromExifToolProfile(ByVal profile As String) As Byte()
            If String.IsNullOrEmpty(profile) Then Return Nothing
            ' Splitting into at most four parts yields the empty text before the first LF, then
            ' the type, then the length, then all remaining hex, which keeps its own line breaks.
            Dim Split() As String = profile.Split({vbLf}, 4, StringSplitOptions.None)
            If Split.Length < 4 Then Return Nothing
            Dim Len As Integer
            ' TryParse accepts the space padding around the length. A non-numeric length returns
            ' Nothing.
            If Integer.TryParse(Split(2), Len) Then
                Split(3) = Split(3).Replace(vbLf, "")
                ' A length larger than the available hex pairs, or negative, returns Nothing. A
                ' length of 0 yields an empty array.
                If Len < 0 OrElse Len > (Split(3).Length \ 2) Then Return Nothing

                Dim ReturnVal(Len - 1) As Byte

                For i As Integer = 0 To (Len << 1) - 1 Step 2
                    ' Each pair of hex digits becomes one byte, so "0102FF" gives 1, 2, 255. A
                    ' non-hex pair makes Byte.Parse throw.
                    ReturnVal(i >> 1) = Byte.Parse(Split(3).Substring(i, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
                Next

                Return ReturnVal
            End If
            Return Nothing
        End Function

        Property Orientation As TiffOrientation
            Get
                ' Always reports Normal, and any assignment throws NotSupportedException.
                Return TiffOrientation.Normal
            End Get
            Set(value As TiffOrientation)
                Throw New NotSupportedException
            End Set
        End Property

        Public Function Width() As Integer Implements MetaPicture.Width
            ' Returns the header width once initialised, and otherwise Nothing, which is 0 for an
            ' Integer.
            If _Init Then Return _HDR.Width
            Return Nothing
        End Function

        Public Property UseICCProfile As Boolean
            Get
                Return _UseICCProfile
            End Get
            Set(ByVal value As Boolean)
                _UseICCProfile = value
            End Set
        End Property

#End Region

    End Class
End Namespace
