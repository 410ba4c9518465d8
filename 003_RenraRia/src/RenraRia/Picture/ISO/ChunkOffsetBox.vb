Imports System.IO
Imports System.Text

Namespace RenraRia.Picture.ISO
    ''' <summary>
    ''' ISO Box Type: 'stco', Chunk Offset Box
    ''' The chunk offset table gives the index of each chunk into the containing file.
    ''' There are two variants; permitting the use of 32-bit or 64-bit offsets. 
    ''' The latter is useful when managing very large presentations. 
    ''' At most one of these variants will occur in any single instance of a sample table.
    ''' </summary>
    Public Class BoxChunkOffset : Inherits FullBox

        Protected _Version As Integer
        Protected _Flags As Integer

        Protected _Count As UInt32
        Protected _ChunkOffsets() As UInt32

        Public Sub New(ByVal Header As BMFF, ByVal Parent As BoxContainer, ByVal Stream As Stream, ByVal Position As UInt32)
            MyBase.New(Header, Parent, Stream, "stco", Position)

            Dim _Offset As Integer = 0
            Dim bData() As Byte = Me.Data

            _Version = bData(0)
            _Flags = bData(1) << 0 Or
                     bData(2) << 0 Or
                     bData(3)
            _Offset = 4

            _Count = _Convert.getUInteger(bData, _Offset)
            _Offset += 4

            Dim _Entries As Integer = CInt(Math.Min(CLng(_Count), CLng(Math.Max(0, bData.Length - _Offset) \ 4)))
            ReDim _ChunkOffsets(_Entries - 1)
            For i As Integer = 0 To _ChunkOffsets.GetUpperBound(0)
                _ChunkOffsets(i) = _Convert.getUInteger(bData, _Offset)
                _Offset += 4
            Next

        End Sub

        Public Function Offset(Optional Index As Integer = 0) As UInt32
            Offset = _ChunkOffsets(Index)
        End Function

        Public Overrides Function Debug(Optional Indent As Integer = 0, _
                                        Optional Text As String = vbTab, _
                                        Optional Delimiter As Char = " "c) As String
            Dim _String As New StringBuilder

            _String.AppendLine(MyBase.Debug(Indent, Text, Delimiter))
            Indent += 1

            _String.AppendLine(JPEG.Indent(Indent, Text) & ISO_Count & Delimiter & _Count.ToString)

            For i As Integer = 0 To _ChunkOffsets.GetUpperBound(0)
                _String.AppendLine(JPEG.Indent(Indent, Text) & i.ToString & ISO_Offset & Delimiter & _ChunkOffsets(i).ToString)
            Next

            Indent -= 1
            Return _String.ToString(0, _String.Length - 2)

        End Function

    End Class

    ''' <summary>
    ''' ISO Box Type: 'co64', Chunk Large Offset Box
    ''' The chunk offset table gives the index of each chunk into the containing file.
    ''' There are two variants; permitting the use of 32-bit or 64-bit offsets. 
    ''' The latter is useful when managing very large presentations. 
    ''' At most one of these variants will occur in any single instance of a sample table.
    ''' </summary>
    Public Class BoxChunkLargeOffset : Inherits FullBox

        Protected _Version As Integer
        Protected _Flags As Integer

        Protected _Count As UInt32
        Protected _ChunkOffsets() As UInt64

        Public Sub New(ByVal Header As BMFF, ByVal Parent As BoxContainer, ByVal Stream As Stream, ByVal Position As UInt32)
            MyBase.New(Header, Parent, Stream, "co64", Position)

            Dim _Offset As Integer = 0
            Dim bData() As Byte = Me.Data

            _Version = bData(0)
            _Flags = bData(1) << 0 Or
                     bData(2) << 0 Or
                     bData(3)
            _Offset = 4

            _Count = _Convert.getUInteger(bData, _Offset)
            _Offset += 4

            Dim _Entries As Integer = CInt(Math.Min(CLng(_Count), CLng(Math.Max(0, bData.Length - _Offset) \ 8)))
            ReDim _ChunkOffsets(_Entries - 1)
            For i As Integer = 0 To _ChunkOffsets.GetUpperBound(0)
                _ChunkOffsets(i) = _Convert.getULong(bData, _Offset)
                _Offset += 8
            Next

        End Sub

        Public Function Offset(Optional Index As Integer = 0) As UInt64
            Offset = _ChunkOffsets(Index)
        End Function

        Public Overrides Function Debug(Optional Indent As Integer = 0, _
                                        Optional Text As String = vbTab, _
                                        Optional Delimiter As Char = " "c) As String
            Dim _String As New StringBuilder

            _String.AppendLine(MyBase.Debug(Indent, Text, Delimiter))
            Indent += 1

            _String.AppendLine(JPEG.Indent(Indent, Text) & ISO_Count & Delimiter & _Count.ToString)

            For i As Integer = 0 To _ChunkOffsets.GetUpperBound(0)
                _String.AppendLine(JPEG.Indent(Indent, Text) & i.ToString & ISO_Offset & Delimiter & _ChunkOffsets(i).ToString)
            Next

            Indent -= 1
            Return _String.ToString(0, _String.Length - 2)

        End Function

    End Class

End Namespace
