' Finds IFDs inside a parsed Tiff for the UNI_Tiff interface and exposes its maker notes. Every
' lookup starts from the root IFD in mv_IFD. Pages are found by walking the Child links. The Exif,
' GPS and Interoperability IFDs are reached through pointer tags whose values are IFD objects.
' Maker notes come from the Exif MakerNote tag, with a second source in the root DNGPrivateData
' tag when mv_IDName is "Nikon".
Namespace RenraRia.Picture

    <DebuggerDisplay("Tiff({mv_IDName}): ID={mv_IDNumber}, ByteOrder={mv_ByteOrder}, Pages={Pages}")>
    Partial Public Class Tiff
        Inherits TiffContainer
        Implements MetaPicture, UNI_Tiff

#Region "TiffContainer Implements"

        ''' <summary>
        ''' Returns Nothing when the root IFD is missing, when a pointer tag is absent or its value
        ''' is not an IFD, or when the chain is shorter than asked.
        ''' </summary>
        Private Function UNI_Tiff_GetIFDByDef(ByVal DefaultIFD As IFDPos) As UNI_IFD Implements UNI_Tiff.GetIFDByDef
            Dim tmp As IFD = mv_IFD
            If tmp Is Nothing Then Return Nothing
            Select Case DefaultIFD
                ' Any value above None counts steps along the Child chain, so a value of 2 returns
                ' the root's child's child; running off the end falls through to the final Return
                ' Nothing.
                Case Is > IFDPos.None
                    Dim count As UInteger = 0
                    tmp = mv_IFD
                    Do Until tmp Is Nothing
                        If count = DefaultIFD Then Return tmp
                        tmp = tmp.Child
                        count += 1UI
                    Loop
                Case IFDPos.None
                    Return Nothing
                Case IFDPos.ExifIFD
                    Dim tmp2 As IFDTag = mv_IFD.Tag(ExifTag.Exif_IFD)
                    If tmp2 Is Nothing Then Return Nothing
                    Return TryCast(tmp2.Value, IFD)
                ' The Interoperability IFD is two hops away, reached through the Exif IFD's own
                ' pointer tag rather than from the root.
                Case IFDPos.InteroperabilityIFD
                    Dim tmp2 As IFDTag = Me.mv_IFD.Tag(ExifTag.Exif_IFD)
                    If tmp2 Is Nothing Then Return Nothing
                    Dim exif As IFD = TryCast(tmp2.Value, IFD)
                    If exif Is Nothing Then Return Nothing
                    tmp2 = exif.Tag(ExifTag.Interoperability_IFD)
                    If tmp2 Is Nothing Then Return Nothing
                    Return TryCast(tmp2.Value, IFD)
                Case IFDPos.GPSIFD
                    Dim tmp2 As IFDTag = mv_IFD.Tag(ExifTag.GPSInfo_IFD)
                    If tmp2 Is Nothing Then Return Nothing
                    Return TryCast(tmp2.Value, IFD)
                Case IFDPos.MakerNotesIFD
                    Dim exif As IFD = GetIFDByDef(IFDPos.ExifIFD)
                    If Not exif Is Nothing Then
                        Dim info As IFDTag = exif.Tag(ExifTag.MakerNote)
                        If Not info Is Nothing Then
                            Dim n As MakerNotes = TryCast(info.Value, MakerNotes)
                            Return n.IFD
                        End If
                    End If
                    ' Reached only when no Exif MakerNote tag was found; the Nikon case reads
                    ' maker notes from the root's DNGPrivateData tag instead.
                    If mv_IDName = "Nikon" Then
                        Dim info As IFDTag = mv_IFD.Tag(ExifTag.DNGPrivateData)
                        If Not info Is Nothing Then
                            Dim n As MakerNotes = TryCast(info.Value, MakerNotes)
                            Return n.IFD
                        End If
                    End If
            End Select
            Return Nothing
        End Function

        ''' <summary>
        ''' Index is zero-based along the Child chain, so 0 is the root; a negative Index or one
        ''' past the last page never matches and gives Nothing.
        ''' </summary>
        Private Function UNI_Tiff_Page(ByVal Index As Integer) As UNI_IFD Implements UNI_Tiff.Page
            Dim count As Integer = 0
            Dim tmp As IFD = mv_IFD
            Do Until tmp Is Nothing
                If count = Index Then Return tmp
                tmp = tmp.Child
                count += 1
            Loop
            Return Nothing
        End Function

#End Region

#Region "Metadata - Import"

        ''' <summary>
        ''' Uses the same two sources in the same order as the MakerNotesIFD lookup, but returns the
        ''' MakerNotes object itself, or Nothing when neither tag holds one.
        ''' </summary>
        Public Overrides ReadOnly Property MakerNotes() As MakerNotes
            Get
                Dim exif As IFD = GetIFDByDef(IFDPos.ExifIFD)
                If Not exif Is Nothing Then
                    Dim info As IFDTag = exif.Tag(ExifTag.MakerNote)
                    If Not info Is Nothing Then
                        Return TryCast(info.Value, MakerNotes)
                    End If
                End If
                If mv_IDName = "Nikon" Then
                    Dim info As IFDTag = mv_IFD.Tag(ExifTag.DNGPrivateData)
                    If Not info Is Nothing Then
                        Return TryCast(info.Value, MakerNotes)
                    End If
                End If
                Return Nothing
            End Get
        End Property

#End Region

    End Class

End Namespace
