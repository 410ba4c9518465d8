Imports RenraRia

Partial Public Class BASICResult
    Implements RenraRia.Localization.ILocalizationResource
    ''' <summary>
    ''' Der Typ eines Tokens im String
    ''' </summary>
    Public Enum TokenType
        ''' <summary>
        ''' Leer
        ''' </summary>
        [Empty]
        ''' <summary>
        ''' Marks a function name token; EvaluateFunction reads its arguments from the Result of
        ''' Child at even indices 0, 2, 4 and tells argument forms apart by Child.Count, for example
        ''' 3 children for two arguments and 5 for three.
        ''' </summary>
        [Function]
        ''' <summary>
        ''' Eine Fließkommazahl
        ''' </summary>
        [Number]
        ''' <summary>
        ''' Ein Operator
        ''' </summary>
        [Operator]
        ''' <summary>
        ''' Eine öffnende Klammer
        ''' </summary>
        [BracketOpen]
        ''' <summary>
        ''' Eine schließende Klammer
        ''' </summary>
        [BracketClose]
        ''' <summary>
        ''' Ein String in Anführungszeichen
        ''' </summary>
        [String]
        ''' <summary>
        ''' Ein Komma
        ''' </summary>
        [Separator]
        ''' <summary>
        ''' Ein Ergebnis
        ''' </summary>
        [Result]
        ''' <summary>
        ''' Bloßes Klammer-Paar
        ''' </summary>
        [Bracket]
        'Eine urbekannte Zeichenfolge
        Unknown = -1
    End Enum
    Partial Private Class OperatorPriority
        ''' <summary>
        ''' Stays -1 when the token is not an operator, or when its upper-cased Value matches none
        ''' of the cases, so SortPriorityIndex places such entries ahead of every ranked operator.
        ''' </summary>
        Public Priority As Integer = -1
        ''' <summary>
        ''' Ranks one operator token on a scale of 1 to 6 and stores its position in Index for
        ''' tie-breaking; the token's Value is upper-cased before it is compared with the CPQ result
        ''' of each case.
        ''' </summary>
        Public Sub New(ByRef OperatorToken As Token, Position As Integer)
            Index = Position
            Select Case OperatorToken.Type
                Case TokenType.Operator
                    Select Case OperatorToken.Value.ToUpper
                        Case CPQ("'")
                            Priority = 4
                        Case CPQ("_")
                            Priority = 1
                        Case CPQ("+"), CPQ("."), CPQ("]"), CPQ("NōɅ")
                            Priority = 2
                        Case CPQ("*"), CPQ(",")
                            Priority = 3
                        Case CPQ("<"), CPQ("="), CPQ("?"), CPQ(">Ŀ"), CPQ(">ļ"), CPQ("<ļ")
                            Priority = 5
                        Case CPQ("BŌɅ"), CPQ("Mœ"), CPQ("[ōɓ"), CPQ("Mōɕ")
                            Priority = 6
                        Case Else
                            ' An unranked operator only has its text shown in a message box with
                            ' no icon and a single Ok button; the constructor still returns
                            ' normally, with Priority left at -1.
                            RenraRia.MessageBox.Message.Show(OperatorToken.Value, "", RenraRia.MessageBox.eIcon.None, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                    End Select
            End Select
        End Sub
        ''' <summary>
        ''' Comparison in the shape List.Sort accepts: lower Priority comes first, and within equal
        ''' Priority the smaller Index comes first, so operators of the same rank keep their
        ''' left-to-right order. Example: (2, index 5) against (2, index 3) returns 1, which puts
        ''' index 3 first; (1, index 9) against (2, index 0) returns -1.
        ''' </summary>
        Public Shared Function SortPriorityIndex(First As OperatorPriority, Second As OperatorPriority) As Integer
            If First.Priority < Second.Priority Then
                Return -1
            ElseIf First.Priority > Second.Priority Then
                Return 1
            ElseIf First.Priority = Second.Priority Then
                If First.Index < Second.Index Then
                    Return -1
                ElseIf First.Index > Second.Index Then
                    Return 1
                End If
            End If
            ' Reached only when both Priority and Index are equal, that is, when the two entries
            ' share a position.
            Return 0
        End Function
    End Class
    ''' <summary>
    ''' Explicit values 0 to 9 fix each character class's number, so it does not depend on
    ''' declaration order.
    ''' </summary>
    Public Enum CharTypeName As Integer
        [Empty] = 0
        [Alpha] = 1
        [Number] = 2
        [Operator] = 3
        [BracketOpen] = 4
        [BracketClose] = 5
        [Quotationmark] = 6
        [Separator] = 7
        [WhiteChar] = 8
        [Unknown] = 9
    End Enum
    ''' <summary>
    ''' Members take implicit values 0, 1, 2 … in declaration order, so inserting or moving one
    ''' shifts every later value. Literal _Resources indexes used elsewhere in this class line up
    ''' with these positions (4 is UnknownFunction, 16 NoAFFieldActive, 20 NoEvaluationPossible) and
    ''' would no longer match after a reorder.
    ''' </summary>
    Public Enum ResourceIndex As Integer
        UnknownOperator
        IndexOutOfRange
        IndexIsNoNumber
        ValueIsNoArray
        UnknownFunction
        AFPosSize
        DataNotAvailable
        ErrorOccurred
        ErrorDefValuesVarySize
        TagNotNumeric
        AccessFailed
        QueryOutsideMemoryBounds
        UnsupportedVariableType
        ReferencesNotNumeric
        ValueNotExists
        TagNotExists
        NoAFFieldActive
        Position
        Size
        NotSet
        NoEvaluationPossible
        UnknownDataFormat
        TranslationError
        NKNoModel
        NKNoSerialnumber
        NKShutterCountIncorrect
        NKSerialNumberIncorrect
    End Enum
End Class

Namespace Thumbnail
    ''' <summary>
    ''' Shows the DBInfo file name in the debugger's variable windows instead of the bare type name.
    ''' </summary>
    <DebuggerDisplay("PictureInfo({DBInfo.FileName})")>
    Public Class PictureInfo
        Implements IDisposable
        Public SoundFile As File.FileInfo = Nothing
        ''' <summary>Der Eintrag der Dateiansicht, der die Bildinformation zeigt</summary>
        Public ListViewItem As ListViewItem = Nothing
        ''' <summary>
        ''' Set to True by Dispose(Boolean) on its first call; later calls see True and skip the
        ''' release.
        ''' </summary>
        Public IsDisposed As Boolean = False
        Public DBInfo As DBFileInfo
        Public DBThumb As New DBThumbInfo
        ''' <summary>
        ''' Backing field of FileInfo; assign through the property so that the cached hash and the
        ''' DBInfo name, folder and write time stay in step.
        ''' </summary>
        Protected _FileInfo As File.FileInfo
        Public FileError As Boolean
        Public DrawInfo As Redraw
        Public SortValue As Object
        Public SortType As EnumSortType
        ''' <summary>
        ''' Starts as the hash of an empty string until the FileInfo setter or GenerateHashCode
        ''' replaces it with the hash of the full path.
        ''' </summary>
        Private _HashCode As Integer = "".GetHashCode
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Builds the entry from an existing file object. The FileInfo setter fills the hash and
        ''' the DBInfo path fields, then a volume name is looked up and the item is marked ToDraw.
        ''' </summary>
        Public Sub New(ByVal finfo As File.FileInfo)
            FileInfo = finfo
            Dim target As String = finfo.FullName
            'Bereich überprüfen
            If target.StartsWith(CPQ("^ŝ")) Then
                ' For paths that begin with the CPQ prefix, the volume name is the path root from
                ' Path.GetPathRoot rather than a drive label.
                DBInfo.VolumeName = System.IO.Path.GetPathRoot(target.ToString)
            ElseIf target.Length >= 2 AndAlso target(1) = ":"c Then
                ' A drive-letter path, meaning one whose second character is a colon, takes the
                ' drive's volume label, but only while the drive reports IsReady. Otherwise, and
                ' for any other path form, VolumeName keeps its previous value.
                Dim d As New IO.DriveInfo(target.ToString)
                If d.IsReady Then
                    DBInfo.VolumeName = d.VolumeLabel
                End If
                d = Nothing
            End If
            DrawInfo = Redraw.ToDraw
            target = Nothing
        End Sub
        ''' <summary>
        ''' Same steps as the file-object constructor, but the file object comes from
        ''' File.FileInfo.Create and the volume checks run on the string as passed.
        ''' </summary>
        Public Sub New(ByVal fileName As String)
            FileInfo = File.FileInfo.Create(fileName)
            If fileName.StartsWith(CPQ("^ŝ")) Then
                DBInfo.VolumeName = System.IO.Path.GetPathRoot(fileName)
            ElseIf fileName.Length >= 2 AndAlso fileName(1) = ":"c Then
                Dim d As New IO.DriveInfo(fileName)
                If d.IsReady Then
                    DBInfo.VolumeName = d.VolumeLabel
                End If
                d = Nothing
            End If
            DrawInfo = Redraw.ToDraw
        End Sub
        Public Property FileInfo() As File.FileInfo
            Get
                Return _FileInfo
            End Get
            Set(ByVal value As File.FileInfo)
                ' Setting a file also recomputes the cached hash from FullName and copies the
                ' name, folder and last write time into DBInfo. Assigning Nothing throws at the
                ' hash step because FullName is read from it.
                _FileInfo = value
                _HashCode = _FileInfo.FullName.GetHashCode
                DBInfo.FileName = _FileInfo.Name
                DBInfo.Folder = _FileInfo.DirectoryName
                DBInfo.LastWriteTime = _FileInfo.LastWriteTime
            End Set
        End Property
        ''' <summary>
        ''' Shadows hides Object.GetHashCode rather than overriding it, so only calls made through a
        ''' PictureInfo-typed reference get this cached path hash; code that works through Object,
        ''' such as hash-based collections, uses the inherited method.
        ''' </summary>
        Public Shadows Function GetHashCode() As Integer
            Return _HashCode
        End Function
        Public Sub GenerateHashCode()
            ' FileInfo must already be set, or reading FullName throws.
            _HashCode = FileInfo.FullName.GetHashCode
        End Sub
        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' Release happens once: the fields are cleared only on the first call that passes
            ' disposing True. IsDisposed becomes True even when disposing is False, so a later
            ' Dispose(True) skips the release.
            If Not Me.IsDisposed Then
                If disposing Then
                    _FileInfo = Nothing
                    DBThumb.Dispose()
                    Me.SoundFile = Nothing
                End If
            End If
            Me.IsDisposed = True
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' This code added by Visual Basic to correctly implement the disposable pattern.
            GC.SuppressFinalize(Me)
        End Sub
        ''' <summary>
        ''' Joins every item's full path with the given separator, for example two items a and b
        ''' with ";" give "a;b"; Nothing gives an empty string.
        ''' </summary>
        Public Shared Function FullPathJoin(ByVal Trennelement As String, ByVal FULL() As PictureInfo) As String
            If FULL IsNot Nothing Then
                ' GetUpperBound(0) is -1 for an empty array, which makes Result a zero-length
                ' array, skips the loop and joins to an empty string.
                Dim Result(FULL.GetUpperBound(0)) As String
                For i% = 0 To FULL.GetUpperBound(0)
                    Result(i%) = FULL(i%).FileInfo.FullName
                Next
                Return String.Join(Trennelement, Result)
            Else
                Return ""
            End If
        End Function
        ''' <summary>
        ''' Same mapping as the joining overload, but it returns the path array itself; Nothing
        ''' gives an empty array, not Nothing.
        ''' </summary>
        Public Shared Function FullPathJoin(ByVal FULL() As PictureInfo) As String()
            If FULL IsNot Nothing Then
                Dim Result(FULL.GetUpperBound(0)) As String
                For i% = 0 To FULL.GetUpperBound(0)
                    Result(i%) = FULL(i%).FileInfo.FullName
                Next
                Return Result
            Else
                Return New String() {}
            End If
        End Function
        Public Shared Function FileInfoJoin(ByVal FULL() As PictureInfo) As File.FileInfo()
            If FULL IsNot Nothing Then
                Dim Result(FULL.GetUpperBound(0)) As File.FileInfo
                For i% = 0 To FULL.GetUpperBound(0)
                    Result(i%) = FULL(i%).FileInfo
                Next
                Return Result
            Else
                Return New File.FileInfo() {}
            End If
        End Function
        Public Enum EnumSortType As Integer
            [Empty] = 0
            ''' <summary>
            ''' Empty and Nothing share the value 0, so they are interchangeable, and formatting 0
            ''' prints only one of the two names.
            ''' </summary>
            [Nothing] = 0
            [String] = 1
            [Date] = 2
            [Long] = 3
            [Double] = 4
        End Enum
    End Class
    ''' <summary>
    ''' Holds a thumbnail with its size, metadata flags and EXIF fields. The image lives either as a
    ''' bitmap or as encoded bytes, and CompressImage moves it from the first form to the second.
    ''' </summary>
    Public Class DBThumbInfo
        Implements IDisposable
        Public Width As Integer = 0
        Public Height As Integer = 0
        Public PixelCount As UInt32 = 0
        Public HasExif As Boolean = False
        Public HasIPTC As Boolean = False
        Public HasXMP As Boolean = False
        Public HasICC As Boolean = False
        Public Is3D As Boolean = False
        Public HasXMPSideCar As Boolean = False

        Public ExifDateTimeOriginal As Date
        Public ExifMake As String = ""
        Public ExifModel As String = ""
        Public ExifArtist As String = ""
        Public ExifExposureTime As Types.Bruch = Nothing
        Public ExifFNumber As Types.Bruch = Nothing
        Public ExifFocalLength As Types.Bruch = Nothing
        Public ExifISOSpeedRating As Integer = 0

        Public ThumbDifficulty As ThumbnailDifficulty = ThumbnailDifficulty.Empty

        ''' <summary>
        ''' _Image and _JPEG hold the thumbnail in one of two forms: a live bitmap, or the bytes
        ''' written by CompressImage, from which the Image getter rebuilds a bitmap on demand.
        ''' </summary>
        Private _Image As Drawing.Image = Nothing
        Private _JPEG As Byte() = Nothing
        ''' <summary>
        ''' Time of the last read of Image; CompressImage leaves alone any bitmap read within the
        ''' last 30 seconds.
        ''' </summary>
        Friend _ImageGet As Date
        Public Property Image() As Drawing.Image
            Get
                _ImageGet = Now
                If _Image IsNot Nothing Then
                    Return _Image
                ElseIf _JPEG IsNot Nothing Then
                    ' The MemoryStream is left open because GDI+ needs a bitmap's source stream
                    ' for as long as the bitmap lives. After decoding, both the bitmap and the
                    ' bytes are kept until the next CompressImage.
                    _Image = New Drawing.Bitmap(New IO.MemoryStream(_JPEG))
                    Return _Image
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal value As Drawing.Image)
                ' Assigning a bitmap discards any encoded bytes, so the next CompressImage encodes
                ' the new image afresh.
                _Image = value
                _JPEG = Nothing
            End Set
        End Property
        ''' <summary>
        ''' JPEG quality 75, passed as a Long because that is the type the Quality parameter takes;
        ''' the value is shared by every instance.
        ''' </summary>
        Private Shared _JPEGEncoderParameter As New System.Drawing.Imaging.EncoderParameter(System.Drawing.Imaging.Encoder.Quality, 75&)
        Private Shared _JPEGEncoderParameters As New System.Drawing.Imaging.EncoderParameters(1) With {.Param = {_JPEGEncoderParameter}}
        Private Shared _PNGEncoderParameters As New System.Drawing.Imaging.EncoderParameters(0)
        Public Sub CompressImage()
            ' Nothing to do without a bitmap. A bitmap read within the last 30 seconds also stays
            ' as it is; DateDiff counts whole seconds from _ImageGet to now.
            If _Image Is Nothing Then
            ElseIf DateAndTime.DateDiff(DateInterval.Second, _ImageGet, Now) <= 30& Then

            ElseIf _JPEG Is Nothing Then
                Using ms As New IO.MemoryStream
                    Try
                        ' Pixel formats with an alpha channel are stored as lossless PNG to keep
                        ' their transparency; all others go through the JPEG encoder at quality
                        ' 75.
                        If Drawing.Image.IsAlphaPixelFormat(_Image.PixelFormat) Then 'Transparenz
                            Try
                                _Image.Save(ms, Drawing.Imaging.ImageFormat.Png)
                                _JPEG = ms.ToArray()
                            Catch ex As Exception
                                ' Moving _ImageGet one hour ahead makes DateDiff negative, so the
                                ' 30-second check skips this bitmap for about the next hour
                                ' instead of retrying the failing PNG save on every call.
                                _ImageGet = Now.AddHours(1)
                                Exit Sub
                            End Try
                        Else 'Kein Transparenz
                            ' A failing JPEG save has no Catch here: the Finally closes the
                            ' stream, the exception leaves CompressImage, and the bitmap is kept.
                            _Image.Save(ms, Picture.JPEG.GetEncoderInfo(), _JPEGEncoderParameters)
                            _JPEG = ms.ToArray()
                        End If
                    Finally
                        ms.Close()
                    End Try
                End Using
                Try
                    ' Once the bytes exist, the bitmap is disposed and dropped; the next read of
                    ' Image decodes a new one from _JPEG.
                    _Image.Dispose()
                Catch ex As Exception

                Finally
                    _Image = Nothing
                End Try
            Else
                ' Bytes from an earlier compression are still held, so only the bitmap is
                ' released.
                Try
                    _Image.Dispose()
                Catch ex As Exception

                End Try
                _Image = Nothing
            End If
        End Sub
#Region "IDisposable Support"
        ' IDisposable
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Reading through the Image property first decodes the bytes when only they are held,
            ' so that decoded bitmap is the one disposed. The setter afterwards clears both _Image
            ' and _JPEG.
            If Image IsNot Nothing Then
                Image.Dispose()
            End If
            If _JPEG IsNot Nothing Then
                _JPEG = Nothing
            End If
            Image = Nothing
            Me.ExifDateTimeOriginal = Nothing
            ExifISOSpeedRating = 0
            ExifMake = Nothing
            ExifModel = Nothing
            ExifArtist = Nothing
            ExifFNumber = Nothing
            ExifFocalLength = Nothing
            ExifExposureTime = Nothing
        End Sub
#End Region

    End Class
    ''' <summary>
    ''' Groups a file batch with a Date value named GUID and a tree node in one object.
    ''' </summary>
    Public Class BasicInfoThreadingStructure
        Public Files() As File.FileInfo
        Public GUID As Date
        Public Sub New(ByVal fi() As File.FileInfo, ByVal _GUID As Date)
            Me.GUID = _GUID
            Me.Files = fi
        End Sub
        Public Node As Windows.Forms.TreeNode
    End Class
End Namespace
