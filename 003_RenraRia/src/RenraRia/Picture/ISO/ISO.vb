' Parses an ISO Base Media File Format stream into a list of top-level boxes. Read repeatedly
' calls the two-argument Read, which takes an 8-byte header (a 32-bit size and a four-character
' ASCII type) and hands the same shared stream to the box class chosen for that type. Parsed boxes
' are kept in _Boxes, where the indexer, Count and FindBox can reach them. Failures are recorded
' in the Error container rather than thrown. Close and Dispose close the stream only when
' _bStreamCloseByDispose is True.
#Region "Imports"

Imports System.IO
Imports System.Text

#End Region

Namespace RenraRia.Picture.ISO
Public Class BMFF : Implements IDisposable

#Region "Enumerations"

    ''' <summary>
    ''' Occurs when an error code is raised by the BMFF class.
    ''' </summary>
    Public Enum ErrCode As Integer
        ''' <summary>
        ''' No error.
        ''' </summary>
        Success

        ''' <summary>
        ''' Thrown when the image stream cannot be opened.
        ''' </summary>
        OpenError

        ''' <summary>
        ''' Thrown when the image stream cannot be closed.
        ''' </summary>
        CloseError

        ''' <summary>
        ''' Thrown if an unknown error has occurred.
        ''' </summary>
        ReadError

    End Enum

#End Region

#Region "Variables"

    ''' <summary>
    ''' The ISO Base Media File Format error container.
    ''' </summary>
    Public [Error] As New ErrorContainer("The ISO Base Media File Format Error.")

    ''' <summary>
    ''' One converter is shared by every instance; it turns the raw header bytes into the box size.
    ''' </summary>
    Protected Shared _Convert As New MConvert

    ''' <summary>
    ''' Only the top-level boxes are held here; nested boxes are reached through their containers.
    ''' </summary>
    Protected _Boxes As New List(Of Box)

    ''' <summary>
    ''' The one stream that every box constructor reads from in turn, so its position carries from
    ''' one box to the next.
    ''' </summary>
    Protected _Stream As IO.Stream

    ''' <summary>
    ''' When False, Close and Dispose release the reference without closing the stream, leaving it
    ''' for the caller to close.
    ''' </summary>
    Protected _bStreamCloseByDispose As Boolean = True
    ''' <summary>
    ''' Set only by Read, and only when the stream can seek; while True, Close leaves the stream
    ''' alone.
    ''' </summary>
    Protected _Sparse As Boolean = False
    ''' <summary>
    ''' Indicates that this BMFF class is created by passing a stream to it.<para></para>
    ''' This is needed when Read() is called.
    ''' </summary>
    Public ReadOnly Property Sparse() As Boolean
        Get
            Return _Sparse
        End Get
    End Property

#End Region

#Region "Functions\Subs - Public"

    ''' <summary>
    ''' Opens an existing file read-only by default. If opening fails, the error is recorded in
    ''' Error with the file name and _Stream ends up as Nothing, so check Error before calling Read.
    ''' </summary>
    Public Sub New(ByVal FileName As String, Optional ByVal Mode As FileMode = IO.FileMode.Open, Optional ByVal Access As IO.FileAccess = IO.FileAccess.Read)

        Try
            _Stream = New IO.FileStream(FileName, Mode, Access)

        Catch ex As Exception
            [Error].Add(ErrCode.OpenError, ex.Message, "", FileName)

            Try
                _Stream.Close() : _Stream.Dispose()

            Catch ex1 As Exception : [Error].Add(ErrCode.CloseError, ex.Message, "", FileName) : Finally : _Stream = Nothing
            End Try

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' The caller decides through the flag whether Close and Dispose may close a stream it passes
    ''' in.
    ''' </summary>
    Public Sub New(Stream As IO.Stream, _bStreamCloseByDispose As Boolean)

        ' Pass the stream and the value of _bStreamCloseByDispose
        _Stream = Stream : Me._bStreamCloseByDispose = _bStreamCloseByDispose
    End Sub

    ''' <summary>
    ''' Wraps the array in a MemoryStream, so the boxes are parsed straight from memory.
    ''' </summary>
    Public Sub New(Data() As Byte, _bStreamCloseByDispose As Boolean)

        _Stream = New MemoryStream(Data) : Me._bStreamCloseByDispose = _bStreamCloseByDispose
    End Sub

    ''' <summary>
    ''' Read the ISO Base Media File Format from the Stream.
    ''' </summary>
    ''' <param name="ReadSparse">Read only and don't make a stream.</param>
    Public Sub Read(Optional ByVal ReadSparse As Boolean = False)
        ' A request for sparse reading is ignored on a stream that cannot seek.
        If ReadSparse = True AndAlso _Stream.CanSeek Then _Sparse = True

        Try
            Dim Box As Box = Nothing

            ' Each pass reads one top-level box with this instance as Root and no parent. The loop
            ' stops at the first Nothing, which means end of stream or a box that could not be
            ' built.
            Do
                Box = Read(Me, Nothing)

                If Not Box Is Nothing Then _Boxes.Add(Box)
            Loop Until Box Is Nothing

            _Boxes.TrimExcess()

        Catch ex As Exception
            ' Boxes parsed before the exception stay in _Boxes; the exception type name goes into
            ' the error's last field.
            [Error].Add(ErrCode.ReadError, ex.Message, "", ex.GetType.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Gets the Stream.
    ''' </summary>
    ReadOnly Property Stream() As IO.Stream
        Get
            Return _Stream
        End Get
    End Property

    ''' <summary>
    ''' Reads one box header at the current stream position and returns the matching Box subclass,
    ''' built from the same stream with the size taken from the header. It returns Nothing when the
    ''' read yields no bytes, which ends the loop in Read.
    ''' </summary>
    Public Function Read(Root As BMFF, Parent As BoxContainer) As Box
        ' Bytes 0–3 hold the box size and bytes 4–7 hold the ASCII box type.
        Dim FirstinfoABC(7) As Byte

        ' Read the first 8 bytes from the stream.
        If _Stream.Read(FirstinfoABC, 0, 8) = 0 Then Return Nothing

        ' Convert the first 4 bytes of the FirstinfoABC into a 32bit unsigned integer.
        Dim Length As UInteger = _Convert.getUInteger(FirstinfoABC, 0)
        ' Holds the result of the overridable ReadBox hook for types not matched below.
        Dim Brand As Box

        ' Read the type and convert it into a string.
        Select Case System.Text.Encoding.ASCII.GetString(FirstinfoABC, 4, 4)
            ' Known types each map to a dedicated class, and the header size is passed on so the
            ' class can bound its own reading.
            Case "ftyp" : Return New BoxFileType(Root, Parent, _Stream, Length)
            Case "moov" : Return New BoxMovie(Root, Parent, _Stream, Length)
            Case "mdat" : Return New BoxMediaData(Root, Parent, _Stream, Length)
            Case "trak" : Return New BoxTrak(Root, Parent, _Stream, Length)
            Case "mvhd" : Return New BoxMovieHeader(Root, Parent, _Stream, Length)
            Case "tkhd" : Return New BoxTrakHeader(Root, Parent, _Stream, Length)
            Case "mdhd" : Return New BoxMediaHeader(Root, Parent, _Stream, Length)
            Case "vmhd" : Return New BoxVideoMediaHeader(Root, Parent, _Stream, Length)
            Case "smhd" : Return New BoxSoundMediaHeader(Root, Parent, _Stream, Length)
            Case "hmhd" : Return New BoxHintMediaHeader(Root, Parent, _Stream, Length)
            ' minf, stbl and udta get no special class; a generic BoxContainer is built and given
            ' the type string.
            Case "minf"
                Dim xBox As New BoxContainer(Root, Parent, _Stream, System.Text.Encoding.ASCII.GetString(FirstinfoABC, 4, 4), Length)

                Return xBox

            Case "stbl"
                Dim xBox As New BoxContainer(Root, Parent, _Stream, System.Text.Encoding.ASCII.GetString(FirstinfoABC, 4, 4), Length)

                Return xBox

            Case "stsd" : Return New BoxSampleDescription(Root, Parent, _Stream, Length)
            Case "udta"
                Dim xBox As New BoxContainer(Root, Parent, _Stream, System.Text.Encoding.ASCII.GetString(FirstinfoABC, 4, 4), Length)

                Return xBox

            Case "pdin" : Return New BoxProgressiveDownloadInfo(Root, Parent, _Stream, Length)
            Case "tref" : Return New BoxTrakReference(Root, Parent, _Stream, Length)
            Case "hdlr" : Return New BoxHandler(Root, Parent, _Stream, Length)
            Case "stsz" : Return New BoxSampleSize(Root, Parent, _Stream, Length)
            Case "stco" : Return New BoxChunkOffset(Root, Parent, _Stream, Length)
            Case "co64" : Return New BoxChunkLargeOffset(Root, Parent, _Stream, Length)
            Case Else
                ' Unmatched types go first to ReadBox, so a subclass can supply its own box before
                ' the generic fallback is tried.
                Brand = ReadBox(Root, Parent, _Stream, System.Text.Encoding.ASCII.GetString(FirstinfoABC, 4, 4), Length)

                If Not Brand Is Nothing Then Return Brand

                ' If building a FullBox throws, Nothing is returned, which also stops the
                ' top-level loop in Read.
                Try
                    Return New FullBox(Root, Parent, _Stream, System.Text.Encoding.ASCII.GetString(FirstinfoABC, 4, 4), Length)

                Catch
                    Return Nothing
                End Try

        End Select
    End Function

    ''' <summary>
    ''' Does nothing while the instance is sparse or has no stream.
    ''' </summary>
    Public Sub Close()
        If Not _Stream Is Nothing AndAlso Not _Sparse Then
            Try
                ' Exit Try still runs the Finally block, so the reference is dropped even when the
                ' stream is left open.
                If Not _bStreamCloseByDispose Then Exit Try

                _Stream.Close() : _Stream.Dispose()

            Catch ex As Exception
                [Error].Add(ErrCode.CloseError, ex.Message, "", "")

            Finally
                _Stream = Nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Retrieve a string representing this class and it's data.
    ''' </summary>
    ''' <param name="lvl">The number of times its ancestors should indent themselves.</param>
    ''' <param name="indent">The string to indent with.</param>
    ''' <param name="c">The character to insert between indent characters.</param>
    ''' <returns>String representing this class and it's data.</returns>
    Public Overridable Function Debug(Optional ByVal lvl As Int32 = 0, Optional ByVal indent As String = vbTab, Optional ByVal c As Char = Chr(32)) As String
        Dim tStrBld As New System.Text.StringBuilder

        ' Each top-level box adds its own text on its own line, at the same indent level.
        For N As Integer = 0 To _Boxes.Count - 1
            With _Boxes(N)
                tStrBld.AppendLine(.Debug(lvl, indent, c))
            End With
        Next

        ' Removes the last two characters, the line break written by the final AppendLine.
        Return tStrBld.ToString(0, tStrBld.Length - 2)

    End Function

    ''' <summary>
    ''' Read the ISO Base Media File Format from the Stream.
    ''' </summary>
    ''' <param name="Root">Passes the BMFF class to the new box.</param>
    ''' <param name="Parent">Passes the parent box to the new box.</param>
    ''' <param name="Stream">Passes the stream to the new box.</param>
    ''' <param name="BoxType">The box type.</param>
    ''' <param name="Length">The box length.</param>
    ''' <returns>A BMFF BoxContainer.</returns>
    Protected Overridable Function ReadBox(ByVal Root As BMFF, ByVal Parent As BoxContainer, ByVal Stream As IO.Stream, ByVal BoxType As String, ByVal Length As UInteger) As Box
        ' The base class recognises no extra types; Read falls through to FullBox whenever this
        ' returns Nothing.
        Return Nothing
    End Function

#End Region

#Region "Functions\Subs - Box Finder"

    Public Function Count() As Integer
        Return _Boxes.Count
    End Function

    ''' <summary>
    ''' Indexes top-level boxes only, in the order Read found them.
    ''' </summary>
    Default Public ReadOnly Property Box(ByVal i As Integer) As Box
        Get
            Return _Boxes.Item(i)
        End Get
    End Property

    ''' <summary>
    ''' Finds the FindIndex-th box, counted from zero, whose type equals BoxID. All top-level boxes
    ''' are checked before any container is searched. ToDepth 0 limits the search to the top level.
    ''' </summary>
    Public Function FindBox(ByVal BoxID As String, Optional ByVal FindIndex As Integer = 0, Optional ByVal ToDepth As Integer = -1) As Box
        Dim BoxIndex As Integer = -1

        For I As Integer = 0 To _Boxes.Count - 1
            If _Boxes.Item(I).BoxType = BoxID Then
                BoxIndex += 1

                ' For example, with three top-level "trak" boxes and FindIndex 1, BoxIndex becomes
                ' 0 at the first and 1 at the second, which is returned.
                If BoxIndex = FindIndex Then Return _Boxes.Item(I)
            End If
        Next

        Dim xBox As Box

        Select Case ToDepth
            ' When the search stops at the top level, a miss returns Nothing without descending.
            Case 0 : Return Nothing

            Case Else
                For I As Integer = 0 To _Boxes.Count - 1
                    xBox = _Boxes.Item(I)

                    If xBox.IsContainer Then
                        ' The count of top-level matches so far and a starting depth of 1 are
                        ' passed into each container's own search.
                        xBox = CType(xBox, BoxContainer).FindBox(BoxID, FindIndex, ToDepth, BoxIndex, 1)

                        If Not xBox Is Nothing Then Return xBox
                    End If
                Next

        End Select

        Return Nothing
    End Function

#End Region

#Region "Functions\Subs - Shared Box Reader"

    ''' <summary>
    ''' Formats 16 bytes as uppercase hex in groups of 4, 2, 2, 2 and 6 bytes, separated by commas.
    ''' It returns an empty string for Nothing or any other length.
    ''' </summary>
    Public Shared Function UUID(ByVal ID() As Byte) As String
        If ID Is Nothing OrElse Not ID.Length = 16 Then Return ""

        Return ID(0).ToString("X2") & ID(1).ToString("X2") & ID(2).ToString("X2") & ID(3).ToString("X2") & "," & ID(4).ToString("X2") & ID(5).ToString("X2") & "," & ID(6).ToString("X2") & ID(7).ToString("X2") & "," & ID(8).ToString("X2") & ID(9).ToString("X2") & "," & ID(10).ToString("X2") & ID(11).ToString("X2") & ID(12).ToString("X2") & ID(13).ToString("X2") & ID(14).ToString("X2") & ID(15).ToString("X2")
    End Function

    ''' <summary>
    ''' Counts digits as floor(log10|n|) + 1: 999 gives 2.9996, then 2, then 3, while 1000 gives 4.
    ''' Zero is special-cased because log10(0) is negative infinity, and 0.5 gives -0.301, then -1,
    ''' then 0.
    ''' </summary>
    Public Shared Function GetDigitCount(ByVal n As Double) As Integer
        If n = 0 Then Return 1

        Dim l As Double = Math.Log10(Math.Abs(n))
        Return System.Convert.ToInt32(Math.Floor(l) + 1)
    End Function

    Public Shared Function GetDigitCount(ByVal n As UInt16) As Integer
        If n = 0 Then Return 1

        Dim l As Double = Math.Log10(n)
        Return System.Convert.ToInt32(Math.Floor(l) + 1)
    End Function

    Public Shared Function GetDigitCount(ByVal n As Int16) As Integer
        If n = 0 Then Return 1

        ' Converting to Double before Math.Abs keeps the negation of Int16.MinValue from
        ' overflowing.
        Dim l As Double = Math.Log10(Math.Abs(CDbl(n)))
        Return System.Convert.ToInt32(Math.Floor(l) + 1)
    End Function

    Public Shared Function GetDigitCount(ByVal n As UInt32) As Integer
        If n = 0 Then Return 1

        Dim l As Double = Math.Log10(n)
        Return System.Convert.ToInt32(Math.Floor(l) + 1)
    End Function

    Public Shared Function GetDigitCount(ByVal n As Int32) As Integer
        If n = 0 Then Return 1

        Dim l As Double = Math.Log10(Math.Abs(CDbl(n)))
        Return System.Convert.ToInt32(Math.Floor(l) + 1)
    End Function

    ''' <summary>
    ''' Writes at most CountTo lines of up to 16 bytes each. Every line starts with the indent, a
    ''' four-digit line number, ';' and c, and each byte is written as '!' followed by two hex
    ''' digits. At least one line is always written, even for an empty array or CountTo below 1.
    ''' </summary>
    Public Shared Function DataDump(ByVal Bytes() As Byte, ByVal CountTo As Integer, Optional ByVal lvl As Int32 = 0, Optional ByVal indent As String = vbTab, Optional ByVal c As Char = Chr(32)) As String
        If Bytes Is Nothing Then Return ""

        Dim i As Integer = 1, N As Integer = 0, sA As New System.Text.StringBuilder

        Do
            sA.Append(JPEG.Indent(lvl, indent) & i.ToString("D4") & Chr(59) & c)

            For X As Integer = 0 To Math.Min(Bytes.Length - N, 16) - 1
                sA.Append(Chr(33) & Bytes(N).ToString("X2"))
                N += 1
            Next

            sA.AppendLine() : i += 1

            ' For example, with 40 bytes and CountTo 2, the first line takes bytes 0–15 and the
            ' second bytes 16–31; then i becomes 3 and the loop ends with 8 bytes left.
            If i <= CountTo AndAlso N < Bytes.Length Then Continue Do

            ' A "-…" line shows that bytes remain beyond the lines printed.
            If N < Bytes.Length Then sA.AppendLine(JPEG.Indent(lvl, indent) & Chr(45) & "…")

            Exit Do
        Loop

        Return sA.ToString()
    End Function

#End Region

#Region "IDisposable Support"

    ''' <summary>
    ''' Set by the first Dispose call, including one made with disposing False.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    Public ReadOnly Property IsDisposed() As Boolean
        Get
            Return disposedValue
        End Get
    End Property

    ''' <summary>
    ''' Only a call with disposing True touches the stream, and only the first such call. Unlike
    ''' Close, this ignores Sparse.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue AndAlso disposing Then
            If Not _Stream Is Nothing Then
                Try
                    ' As in Close, skipping the close still lets Finally drop the reference.
                    If Not _bStreamCloseByDispose Then Exit Try

                    _Stream.Close() : _Stream.Dispose()

                Catch ex As Exception
                    [Error].Add(ErrCode.CloseError, ex.Message, "", disposing)

                Finally
                    _Stream = Nothing
                End Try
            End If
        End If

        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose

        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True) : GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class

''' <summary>
''' Base for every parsed box: it holds the header fields, the link back to the BMFF root and the
''' parent container, and shared debug and search helpers.
''' </summary>
Public MustInherit Class Box

#Region "Variables"

    Protected Shared _Convert As New MConvert

    ''' <summary>
    ''' _Buffer is a four-byte scratch area that subclasses reuse for each fixed field they read
    ''' from the stream.
    ''' </summary>
    Protected _Root As BMFF, _Parent As BoxContainer, _Buffer(3) As Byte, _Length As UInteger, _BoxType As String, _LargeLength As ULong, _ExtendedType() As Byte

#End Region

#Region "Functions\Subs - Constructors"

    Protected Sub New()

    End Sub

#End Region

#Region "Functions\Subs - Public"

    Public MustOverride ReadOnly Property IsContainer() As Boolean

    ''' <summary>
    ''' Retrieve a string representing this class and it's data.
    ''' </summary>
    ''' <param name="lvl">The number of times its ancestors should indent themselves.</param>
    ''' <param name="indent">The string to indent with.</param>
    ''' <param name="c">The character to insert between indent characters.</param>
    ''' <returns>String representing this class and it's data.</returns>
    Public Overridable Function Debug(Optional ByVal lvl As Int32 = 0, Optional ByVal indent As String = vbTab, Optional ByVal c As Char = Chr(32)) As String
        ' Produces the indent, the box type, ')', the effective size, '(' and the extended type
        ' formatted by UUID.
        Return JPEG.Indent(lvl, indent) & _BoxType & Chr(41) & LargeLength.ToString & Chr(40) & BMFF.UUID(_ExtendedType)
    End Function

    Public Overridable ReadOnly Property BoxType() As String
        Get
            Return _BoxType
        End Get
    End Property

    Public Overridable ReadOnly Property Length() As UInteger
        Get
            Return _Length
        End Get
    End Property

    Public Overridable ReadOnly Property LargeLength() As ULong
        Get
            ' Under the ISO BMFF header rules, a size of 1 means a 64-bit size follows and 0 means
            ' the box runs to the end of the file. For those two values the separate 64-bit field
            ' is used; otherwise the 32-bit size is widened.
            If _Length <= 1 Then Return Me._LargeLength Else Return _Length
        End Get
    End Property

    Public Overridable ReadOnly Property ExtendedType() As String
        Get
            Return BMFF.UUID(_ExtendedType)
        End Get
    End Property

    Public ReadOnly Property Parent() As BoxContainer
        Get
            Return _Parent
        End Get
    End Property

    Public ReadOnly Property Root() As BMFF
        Get
            Return _Root
        End Get
    End Property

#End Region

#Region "Functions\Subs - Finder"

    ''' <summary>
    ''' Walks up from the parent. At each ancestor it checks the ancestor's type, then each child,
    ''' then searches inside child containers. The nearest match by ancestor level wins.
    ''' </summary>
    Public Function FindNearestBoxUpper(ByVal BoxID As String) As Box
        Dim Parent As BoxContainer = _Parent, pBox As BoxContainer = Nothing

        Do While Not Parent Is Nothing
            If Parent.BoxType = BoxID Then Return Parent

            For I As Integer = 0 To Parent.Count - 1
                Dim tBox As Box = Parent.Item(I)

                If tBox.BoxType = BoxID Then Return tBox

                ' pBox is the container climbed out of, whose subtree the previous pass already
                ' searched. On the first pass it is Nothing, so every sibling container is
                ' searched.
                If TypeOf tBox Is BoxContainer AndAlso Not tBox Is pBox Then
                    tBox = CType(tBox, BoxContainer).FindNearestBoxDown(BoxID)

                    If Not tBox Is Nothing Then Return tBox
                End If
            Next

            pBox = Parent : Parent = Parent.Parent
        Loop

        Return Nothing
    End Function

    ''' <summary>
    ''' Non-container boxes hold no children, so this base version finds nothing; _BoxIndex is ByRef
    ''' so that the match count can run across recursive searches.
    ''' </summary>
    Public Overridable Function FindBox(ByVal BoxID As String, ByVal FindIndex As Integer, ByVal ToDepth As Integer, Optional ByRef _BoxIndex As Integer = -1, Optional ByVal _CurrentDepth As Integer = 0) As Box
        Return Nothing
    End Function

#End Region

End Class

''' <summary>
''' Parses an "ftyp" box: a four-character major brand, a 32-bit minor version, then four-character
''' compatible brands until the box size is used up.
''' </summary>
Public Class BoxFileType : Inherits Box

#Region "Variables"

    Protected _MajorBrand As String, _MinorVersion As Integer, _CompatibleBrands As New List(Of String)

#End Region

#Region "Functions\Subs - Constructors"

    Public Sub New(ByVal Root As BMFF, ByVal Parent As BoxContainer, ByVal Stream As IO.Stream, ByVal Length As UInteger)
        ' The remaining count starts at the size minus the 8 header bytes. Math.Min keeps the
        ' UInteger from going below zero. For example, a size of 24 leaves 16: 4 for the major
        ' brand, 4 for the minor version and two compatible brands.
        _BoxType = "ftyp" : _Root = Root : _Parent = Parent : _Length = Length : Length -= Math.Min(Length, 8UI)

        ' Read the major brand
        Length -= Math.Min(Length, CUInt(Stream.Read(_Buffer, 0, 4)))

        ' Convert the buffer to a string.
        _MajorBrand = System.Text.Encoding.ASCII.GetString(_Buffer)

        ' Read the minor version
        Length -= Math.Min(Length, CUInt(Stream.Read(_Buffer, 0, 4))) : _MinorVersion = _Convert.getInteger(_Buffer, 0)

        ' Read compatible brands
        Do While Length > 0
            ' Requests at most 4 bytes and never more than remain, so a trailing brand shorter
            ' than four characters is kept only up to what is left.
            Dim Count As Integer = Stream.Read(_Buffer, 0, CInt(Math.Min(Length, 4UI)))

            ' A read of zero bytes ends the loop, so a short stream cannot spin here.
            If Count <= 0 Then Exit Do

            Length -= CUInt(Count)

            ' Convert the buffer to a string & add to the list.
            _CompatibleBrands.Add(System.Text.Encoding.ASCII.GetString(_Buffer, 0, Count))
        Loop

        _CompatibleBrands.TrimExcess()

    End Sub

#End Region

#Region "Functions\Subs - Public"

    Public ReadOnly Property MajorBrand() As String
        Get
            Return _MajorBrand
        End Get
    End Property

    Public ReadOnly Property MinorVersion() As Integer
        Get
            Return _MinorVersion
        End Get
    End Property

    Public ReadOnly Property CompatibleBrands() As String()
        Get
            ' Returns a new array on each call, so callers cannot change the stored list.
            Return _CompatibleBrands.ToArray()
        End Get
    End Property

#End Region

    Public Overrides ReadOnly Property IsContainer() As Boolean
        Get
            Return False
        End Get
    End Property

End Class
End Namespace
