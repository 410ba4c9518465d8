Imports RenraRia.Shared
Imports System.Runtime.InteropServices
Imports Accord.Vision.Detection

Namespace RenraRia.Picture

    Partial Public Class MakerNotes

#Region "Current TiffStruct Instance"

        Friend Property Parent As Object
            Get
                Return mv_Parent
            End Get
            Set(value As Object)
                mv_Parent = value
            End Set
        End Property

#End Region

#Region "Public Methods and Properties"

        ''' <summary>
        ''' Appends by growing the array one slot with ReDim Preserve, which copies the whole array
        ''' each call, so indexes follow the order of adding. mv_ThumbNail must already be an array,
        ''' even an empty one, because its Length is read first.
        ''' </summary>
        Private Sub AddThumbNail(ByVal ThumbNail As Binary)

            Dim newIndex As Integer = mv_ThumbNail.Length

            ReDim Preserve mv_ThumbNail(newIndex)
            mv_ThumbNail(newIndex) = ThumbNail

        End Sub

        Public Function ThumbNailExists() As Boolean
            Return mv_ThumbNail.Length > 0
        End Function

        Public Function ThumbNailCount() As Integer
            Return mv_ThumbNail.Length
        End Function

        Public Function ThumbNail(ByVal Index As Integer) As Binary

            ' A negative index, or one at or past the count, returns Nothing instead of throwing.
            ' For example, with two thumbnails, index 2 gives Nothing.
            If Index < 0 Or Index >= mv_ThumbNail.Length Then
                Return Nothing
            End If

            Return mv_ThumbNail(Index)

        End Function

        Public Function BinData() As Binary
            Return mv_Data
        End Function

        ''' <summary>
        ''' Reads the block that tags 2, 3 and 4 describe, with tag 4 as the start and tag 3 as the
        ''' byte count, and keeps it as a thumbnail. The three tags are deleted and Dirty is set
        ''' only when that read raises errors or yields no bytes.
        ''' </summary>
        Private Sub DeleteThumbnailPointers(ByVal Data As TiffStruct)

            Dim xIFD As IFD = mv_xIFD

            If xIFD IsNot Nothing Then

                If mv_xIFD.TagExists(2) And mv_xIFD.TagExists(3) And mv_xIFD.TagExists(4) Then

                    Dim t As IFDTag = mv_xIFD.Tag(2)

                    ' Tag 2 must hold at least two SHORT values, both positive, before anything is
                    ' read.
                    If t.Length > 1 And t.ValueType = TIFF_IFDType.SHORT Then

                        Dim i() As UInt16 = t.Value

                        If i(0) > 0 And i(1) > 0 Then

                            With mv_xIFD

                                If CInt(.Tag(3).Value) > 0 Then

                                    ' j records the debug log size so that entries written during
                                    ' a failed read can be trimmed away afterwards.
                                    Dim j As Integer = 0

                                    If Debug.Switch = 1 Then
                                        j = Debug.Root.Count
                                    End If

                                    ' The caller's error container is set aside and a fresh one
                                    ' installed, so the Count check below sees only errors from
                                    ' this read. The original is put back on both paths.
                                    Dim eC As ErrorContainer = Data.Error
                                    Data.Error = New ErrorContainer
                                    Dim t_Array As Binary

                                    ' With _bDNG set, the bytes come from mv_Data, otherwise from
                                    ' the file through Data.Read.
                                    If _bDNG Then
                                        t_Array = New Binary(mv_Data.getByteArray(CInt(.Tag(4).Value), CInt(mv_xIFD.Tag(3).Value)), mv_ByteOrder, qi.gdo(""), BinaryCharSet.Default, -1)
                                    Else
                                        t_Array = New Binary(CType(Data.Read(TIFF_IFDType.BYTE, CUInt(mv_xIFD.Tag(4).Value), CUInt(mv_xIFD.Tag(3).Value)), Byte()), Data.ByteOrder, qi.gdo(""), BinaryCharSet.Default, -1)
                                    End If

                                    If Data.Error.Count = 0 AndAlso t_Array.Count > 0 Then

                                        AddThumbNail(t_Array)

                                    Else

                                        If Debug.Switch = 1 Then
                                            If Debug.Root.Count <> j Then
                                                Debug.Root.Resize(j)
                                            End If
                                        End If

                                        With Me
                                            .mv_xIFD.TagDelete(2)
                                            mv_xIFD.TagDelete(3)
                                            mv_xIFD.TagDelete(4)
                                            Dirty = True
                                        End With

                                    End If

                                    Data.Error = eC

                                End If

                            End With

                        End If

                    End If

                End If

            End If

        End Sub

        ''' <summary>
        ''' Gathers thumbnails from three places in turn, each added on its own, so one call can add
        ''' from zero to three: tags 4149, 4150 and 4151 as flag, offset and length in Data; a
        ''' sub-IFD in tag 8224 with tags 256, 257 and 258 in the same roles; and raw bytes held in
        ''' tag 256.
        ''' </summary>
        Private Sub DeleteThumbnailPointersDNG(ByVal Data As Binary, Optional FileData As TiffStruct = Nothing, Optional DataOffset As UInt32 = 0)

            If mv_xIFD.TagExists(4149) And mv_xIFD.TagExists(4150) And mv_xIFD.TagExists(4151) Then

                If CInt(mv_xIFD.Tag(4149).Value) = 1 Then

                    ' Here errors are counted rather than swapped out, and any entries added by
                    ' the read are cut off by resizing back to this count.
                    Dim eC As Integer = Data.Error.Count
                    Dim j As Integer = 0

                    If Debug.Switch = 1 Then
                        j = Debug.Root.Count
                    End If

                    Dim t_Array As Binary = Data.getSubBinary(CInt(mv_xIFD.Tag(4150).Value), CInt(mv_xIFD.Tag(4151).Value), Data.ByteOrder, qi.gdo(""))

                    If eC = Data.Error.Count Then
                        ' This path adds the result without checking that it holds any bytes.
                        AddThumbNail(t_Array)
                    Else

                        Data.Error.Resize(eC)

                        If Debug.Switch = 1 Then
                            If Debug.Root.Count <> j Then
                                Debug.Root.Resize(j)
                            End If
                        End If

                        ' A failed read keeps the tags but sets the flag to 0, so the flag test
                        ' above no longer matches on a later call.
                        mv_xIFD.Tag(4149).Value = 0
                        Dirty = True

                    End If

                End If

            End If

            If mv_xIFD.TagExists(8224) Then

                Dim sub_xIFD As IFD = Nothing

                ' If the tag value is not an IFD, the exception is swallowed and sub_xIFD stays
                ' Nothing, which skips this block.
                Try
                    sub_xIFD = mv_xIFD.Tag(8224).Value
                Catch
                End Try
                Dim s_IFD As IFD = TryCast(sub_xIFD, IFD)

                If s_IFD IsNot Nothing AndAlso s_IFD.TagExists(256) AndAlso s_IFD.TagExists(257) AndAlso s_IFD.TagExists(258) Then
                    Try
                        With s_IFD

                            If CInt(.Tag(256).Value) = 1 Then

                                Dim eC As Integer = Data.Error.Count
                                Dim j As Integer = 0

                                If Debug.Switch = 1 Then
                                    j = Debug.Root.Count
                                End If

                                Dim offset As Integer = CInt(.Tag(257).Value)
                                Dim length As Integer = CInt(.Tag(258).Value)
                                Dim t_Array As Binary

                                ' An offset at or past the end of Data goes straight to the file
                                ' fallback below.
                                If offset < Data.Count Then

                                    t_Array = Data.getSubBinary(offset, length, Data.ByteOrder, qi.gdo(""))

                                    If eC <> Data.Error.Count Then

                                        Data.Error.Resize(eC)

                                        If Debug.Switch = 1 Then
                                            If Debug.Root.Count <> j Then
                                                Debug.Root.Resize(j)
                                            End If
                                        End If

                                        .Tag(256).Value = 0
                                        Me.Dirty = True
                                        ' Exit Try skips the file fallback once the flag has been
                                        ' cleared.
                                        Exit Try

                                    ElseIf t_Array.Count > 0 Then

                                        AddThumbNail(t_Array)
                                        Exit Try

                                    End If

                                End If

                                ' The fallback reads from the whole file with the offset shifted
                                ' by DataOffset. For example, DataOffset 1000, offset 200 and
                                ' length 50 need FileData.Length of at least 1250. A DataOffset of
                                ' 0 turns it off.
                                If FileData IsNot Nothing AndAlso DataOffset > 0 AndAlso DataOffset + offset + length <= FileData.Length Then      ' Try New Binary in File

                                    t_Array = New Binary(FileData.Read(TIFF_IFDType.UNDEFINED, CUInt(DataOffset + offset), CUInt(length)), Data.ByteOrder, qi.gdo(""), BinaryCharSet.Default, -1)

                                    If eC = Data.Error.Count AndAlso t_Array.Count > 0 Then
                                        AddThumbNail(t_Array)
                                    End If

                                End If

                            End If

                        End With
                    Catch
                    End Try

                End If

            End If

            ' Tag 256 is read here as embedded bytes; if its value cannot be converted to Byte(),
            ' the exception is caught and nothing is added. The byte order is passed as Nothing.
            If mv_xIFD.TagExists(256) Then

                Try
                    Dim t_Array As Binary = New Binary(CType(mv_xIFD.Tag(256).Value, Byte()), Nothing, qi.gdo(""), BinaryCharSet.Default, -1)

                    AddThumbNail(t_Array)
                Catch
                End Try

            End If

        End Sub

#End Region

    End Class

End Namespace
