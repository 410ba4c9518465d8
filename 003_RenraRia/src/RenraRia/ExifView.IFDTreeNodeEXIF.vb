Imports Microsoft.WindowsAPICodePack.Dialogs
Imports System.Text
Imports RenraRia.Picture

Namespace Global
Partial Public Class ExifView
#If False Then ' repeat: declared in another file of this class
    Implements Localization.ILocalizationResource
#End If

    Partial Private Class IFDTreeNodeEXIF
        ''' <summary>
        ''' Signature of Dirty, which WriteInfo raises after it stores a new value. The paths that
        ''' only delete the tag do not raise it.
        ''' </summary>
        Public Delegate Sub DirtyEventHandler()
#If False Then ' repeat: declared in another file of this class
        Public Event Dirty As DirtyEventHandler
#End If
        ''' <summary>
        ''' Character code of a UserComment, taken from its 8-byte header. WriteInfo writes back a
        ''' header of the same kind, and Unknown is written as ASCII.
        ''' </summary>
        Public Enum UserCommentType
            Unknown = 0
            ASCII = 1   '' Char code "ASCII\0\0\0"
            UNICODE = 2 '' Char code "UNICODE\0"
            JIS = 3     '' Char code "JIS\0\0\0\0\0"
        End Enum
#If False Then ' repeat: declared in another file of this class
        ''' <summary>
        ''' Tag shown and edited by this node. While it is Nothing, ReadInfo returns an empty string
        ''' and WriteInfo adds a new tag.
        ''' </summary>
        Private _oTag As IFDTag
        ''' <summary>
        ''' Directory the tag lives in. Tags are added to and deleted from it, and its Root leads to
        ''' the Exif directory for the DateTime offset.
        ''' </summary>
        Private _oIFD As IFD
        Private _TagNr As ExifTag
        ''' <summary>
        ''' Set by ReadInfo from the UserComment header and read by WriteInfo. ReadInfo must
        ''' therefore run before WriteInfo for an edit to keep the original character code; left at
        ''' Unknown, the comment is written with an ASCII header.
        ''' </summary>
        Private _Type As UserCommentType
        Private _Index As Integer
#End If
        Public Function ReadInfo() As String
            If _oTag Is Nothing Then Return ""
            Select Case _oTag.Tag
                Case ExifTag.UserComment
                    Select Case _oTag.ValueType
                        Case TIFF_IFDType.UNDEFINED, TIFF_IFDType.BYTE
                            ' The text must be longer than the 8-byte header. The header is
                            ' decoded as ASCII, stripped of trailing NULs and upper-cased, so for
                            ' example "ascii" plus three NULs matches "ASCII".
                            If _oTag.Length > 8 Then
                                Dim s As String = System.Text.Encoding.ASCII.GetString(CType(_oTag.Value, Byte()), 0, 8)
                                Select Case s.TrimEnd(ChrW(0)).ToUpper
                                    Case "ASCII"
                                        _Type = UserCommentType.ASCII
                                        ' The text from byte 8 onward is decoded with the system
                                        ' default code page, and its NUL padding is removed.
                                        s = System.Text.Encoding.Default.GetString(CType(_oTag.Value, Byte()), 8, CInt(_oTag.Length) - 8)
                                        Return s.TrimEnd(ChrW(0))
                                    Case "UNICODE" : _Type = UserCommentType.UNICODE
                                        ' The shared Picture helper decodes it using the byte
                                        ' order of the Exif data.
                                        Return Global.RenraRia.Picture.Picture.ConvertUserCommentTagToString(_oTag, _oTag.Root.ByteOrder)
                                    Case "JIS" : _Type = UserCommentType.JIS
                                        ' The JIS text is decoded with code page 50220 from byte 8
                                        ' onward.
                                        s = System.Text.Encoding.GetEncoding(50220).GetString(CType(_oTag.Value, Byte()), 8, CInt(_oTag.Length) - 8)
                                        Return s.TrimEnd(ChrW(0))
                                    ' An unknown header returns nothing here; control falls
                                    ' through to the empty string at the end.
                                    Case Else : _Type = UserCommentType.Unknown
                                End Select
                            Else
                                Return ""
                            End If
                        Case TIFF_IFDType.ASCIIZ
                            _Type = UserCommentType.ASCII
                            If _oTag.Length > 0 Then
                                Dim s As String = CStr(_oTag.Value).TrimEnd(ChrW(0))
                                ' A text header in the first 8 characters is cut off. For example,
                                ' "ASCII" plus three NULs plus "Hello" gives "Hello"; text without
                                ' a header comes back whole.
                                Select Case Left(s, 8).TrimEnd(ChrW(0), " "c)
                                    Case "ASCII" : Return Mid(s, 1 + 8)
                                    Case Else : Return s
                                End Select
                            Else
                                Return ""
                            End If
                        Case Else : _Type = UserCommentType.Unknown
                    End Select
                Case ExifTag.XPAuthor, ExifTag.XPComment, ExifTag.XPSubject, ExifTag.XPTitle
                    Select Case _oTag.ValueType
                        Case TIFF_IFDType.ASCIIZ
                            Return CStr(_oTag.Value).TrimEnd(ChrW(0))
                        Case TIFF_IFDType.UNDEFINED, TIFF_IFDType.BYTE
                            ' The bytes are UTF-16 little-endian over the tag's full length, with
                            ' the terminating NUL trimmed.
                            Return System.Text.Encoding.Unicode.GetString(CType(_oTag.Value, Byte()), 0, CInt(_oTag.Length)).TrimEnd(ChrW(0))
                    End Select
                Case ExifTag.XPKeywords
                    Dim s As String = ""
                    Select Case _oTag.ValueType
                        Case TIFF_IFDType.ASCIIZ
                            s = CStr(_oTag.Value).TrimEnd(ChrW(0))
                        Case TIFF_IFDType.UNDEFINED, TIFF_IFDType.BYTE
                            s = System.Text.Encoding.Unicode.GetString(CType(_oTag.Value, Byte()), 0, CInt(_oTag.Length)).TrimEnd(ChrW(0))
                    End Select
                    If String.IsNullOrEmpty(s) Then Return "" Else Return s.Replace(";", "")
                Case ExifTag.Copyright
                    Dim s As String = CStr(_oTag.Value).TrimEnd(ChrW(0))
                    If String.IsNullOrEmpty(s) Then Return ""
                    ' The value holds up to several NUL-separated parts. For example, "!" NUL
                    ' "Editor" gives part 0 = "" (see below) and part 1 = "Editor"; an _Index
                    ' beyond the last part gives "".
                    Dim a() As String = s.Split(ChrW(0)) '' "x\0"
                    If _Index >= a.Length Then Return ""
                    s = a(_Index)
                    If _oTag.ValueType = TIFF_IFDType.UTF8 Then Return s  '' a UTF-8 string without BOM
                    ' A string that holds UTF-8 bytes is shown converted when the default code
                    ' page can represent it.
                    If TextExtension.IsCharSetUTF8(s) Then
                        If TextExtension.CanConvertFromDefault(s) Then Return TextExtension.ConvertUTF82Ansi(s)
                    End If
                    ' "!" in part 0 is the placeholder WriteInfo puts into an empty first part, so
                    ' it reads back as empty.
                    If _Index = 0 AndAlso s = "!" Then Return "" '' A not interpreted string
                    Return s
                Case ExifTag.DateTime, ExifTag.DateTimeDigitized, ExifTag.DateTimeOriginal
                    If _oTag.Value Is Nothing Then Return ""
                    Dim s As String = (_oTag.Value).ToString
                    Select Case _oTag.Tag
                        Case ExifTag.DateTime
                            Dim i As IFD
                            Try '' in case no ExifIFD
                                ' The offset for DateTime is stored in the Exif directory, not in
                                ' the tag's own directory.
                                i = _oIFD.Root.GetIFDByDef(IFDPos.ExifIFD)
                                If i.TagExists(ExifTag.OffsetTime) Then
                                    Dim x As String = i.Tag(ExifTag.OffsetTime).Value.ToString
                                    If Not x.Contains("!") Then
                                        ' The offset is joined to the date with the separator that
                                        ' WriteInfo splits on, giving the date text, the separator
                                        ' and then for example "+02:00". Offsets containing "!"
                                        ' are not shown.
                                        s &= ChrW(&H7C) & x
                                    End If
                                End If
                            Catch
                            End Try
                        Case ExifTag.DateTimeOriginal
                            If _oIFD.TagExists(ExifTag.OffsetTimeOriginal) Then
                                Try
                                    Dim x As String = _oIFD.Tag(ExifTag.OffsetTimeOriginal).Value.ToString
                                    If Not x.Contains("!") Then
                                        s &= ChrW(&H7C) & x
                                    End If
                                Catch
                                End Try
                            End If
                        Case ExifTag.DateTimeDigitized
                            If _oIFD.TagExists(ExifTag.OffsetTimeDigitized) Then
                                Try
                                    Dim x As String = _oIFD.Tag(ExifTag.OffsetTimeDigitized).Value.ToString
                                    If Not x.Contains("!") Then
                                        s &= ChrW(&H7C) & x
                                    End If
                                Catch
                                End Try
                            End If
                    End Select
                    Return s
                Case Else
                    If _oTag.Value Is Nothing Then Return ""
                    Dim s As String = (_oTag.Value).ToString
                    ' ASCIIZ text holding UTF-8 bytes is converted when the default code page can
                    ' represent it.
                    If _oTag.ValueType = TIFF_IFDType.ASCIIZ AndAlso TextExtension.IsCharSetUTF8(s) AndAlso TextExtension.CanConvertFromDefault(s) Then Return TextExtension.ConvertUTF82Ansi(s)
                    Return s
            End Select
            ' Reached for an unknown UserComment header, unhandled value types of the UserComment
            ' and XP tags, and an ASCIIZ UserComment of length 0.
            Return ""
        End Function
        ''' <summary>
        ''' Stores sInfo back into the tag, in the layout ReadInfo decodes. It returns True after a
        ''' store or delete; each successful store raises Dirty.
        ''' </summary>
        Public Function WriteInfo(ByVal sInfo As String) As Boolean
            If String.IsNullOrEmpty(sInfo) OrElse sInfo.Length = 0 Then
                If _TagNr <> ExifTag.Copyright Then
                    If _oTag Is Nothing Then Return True
                    Return _oIFD.TagDelete(_oTag.Tag)
                End If
            End If
            If _oTag Is Nothing Then ''  Add new Tag
                ' A new tag with no value and type 0; the branch below sets its type and value.
                _oTag = _oIFD.TagAdd(_TagNr, Nothing, CType(0, TIFF_IFDType))
            End If
            Select Case _oTag.Tag
                Case ExifTag.UserComment
                    If _oTag.ValueType <> TIFF_IFDType.UNDEFINED Then _oTag.ValueType = TIFF_IFDType.UNDEFINED
                    Select Case _Type
                        Case UserCommentType.Unknown, UserCommentType.ASCII
                            ' Layout: 8-byte header, then the text, then one trailing NUL. For
                            ' example, "Hi" gives 2 + 9 = 11 bytes: "ASCII", three NULs, "H", "i"
                            ' and NUL.
                            Dim i As Integer = sInfo.Length + 9
                            Dim b(i - 1) As Byte
                            System.Text.Encoding.ASCII.GetBytes("ASCII", 0, 5, b, 0)
                            System.Text.Encoding.Default.GetBytes(sInfo, 0, sInfo.Length, b, 8)
                            _oTag.Value = b
                            RaiseEvent Dirty()
                            Return True
                        Case UserCommentType.UNICODE '' UCS-2 in the byte order of the Exif data, as ReadInfo reads it
                            _oTag.Value = Global.RenraRia.Picture.Picture.ConvertStringToUserCommentTag(sInfo, Global.RenraRia.Picture.Picture.UserCommentType.Unicode, _oTag.Root.ByteOrder).Value
                            RaiseEvent Dirty()
                            Return True
                        Case UserCommentType.JIS
                            ' Same layout with JIS text. The size comes from GetByteCount, because
                            ' the byte count can differ from the character count.
                            Dim i As Integer = System.Text.Encoding.GetEncoding(50220).GetByteCount(sInfo) + 9
                            Dim b(i - 1) As Byte
                            System.Text.Encoding.ASCII.GetBytes("JIS", 0, 3, b, 0)
                            System.Text.Encoding.GetEncoding(50220).GetBytes(sInfo, 0, sInfo.Length, b, 8)
                            _oTag.Value = b
                            RaiseEvent Dirty()
                            Return True
                    End Select
                Case ExifTag.XPAuthor, ExifTag.XPComment, ExifTag.XPSubject, ExifTag.XPTitle
                    If _oTag.ValueType <> TIFF_IFDType.UNDEFINED Then _oTag.ValueType = TIFF_IFDType.UNDEFINED
                    ' UTF-16 little-endian with a terminating NUL character, which takes 2 bytes.
                    _oTag.Value = System.Text.Encoding.Unicode.GetBytes(sInfo & ChrW(0))
                    RaiseEvent Dirty()
                    Return True
                Case ExifTag.XPKeywords
                    If _oTag.ValueType <> TIFF_IFDType.UNDEFINED Then _oTag.ValueType = TIFF_IFDType.UNDEFINED
                    Dim i() As String = Split(sInfo, ";") '' Put in sorted order
                    ' Sorted ignoring case, then joined with ";" and NUL-terminated. For example,
                    ' "b;A" is stored as "A;b".
                    Array.Sort(i, AddressOf Compare)
                    _oTag.Value = System.Text.Encoding.Unicode.GetBytes(String.Join(ChrW(&H3B), i) & ChrW(0))
                    RaiseEvent Dirty()
                    Return True
                Case ExifTag.Copyright
                    Dim s As String = ""
                    If _oTag.Length > 0 Then
                        s = CStr(_oTag.Value).TrimEnd(ChrW(0))
                    End If
                    ' If both the stored value and the input are blank, the tag is removed.
                    If String.IsNullOrEmpty(s.TrimStart().Trim(ChrW(0))) AndAlso String.IsNullOrEmpty(sInfo) Then
                        If _oIFD.TagExists(_TagNr) Then _oIFD.TagDelete(_TagNr)
                        Return True
                    End If
                    Dim a() As String = s.Split(ChrW(0)) '' "x\0y"
                    If a.Length < 2 Then '' Can be UpperBound too, but need at least an Index of one
                        ReDim Preserve a(1) '' Save at least two Values
                    End If
                    Dim bCanReadAt0 As Boolean = True
                    ' Select Case True takes the first matching case. With a = {"Alice","Bob"},
                    ' empty input at _Index 0 gives {"!","Bob"}. Empty input at _Index 1, when
                    ' part 0 is "!" or empty, deletes the tag. Otherwise part _Index takes the
                    ' input and an empty part 0 becomes "!", so writing "Bob" at 1 into an empty
                    ' tag gives "!" NUL "Bob".
                    Select Case bCanReadAt0
                        Case (_Index = 0 AndAlso String.IsNullOrEmpty(sInfo))
                            a(0) = "!"
                        Case (_Index = 1 AndAlso (a(0) = "!" OrElse String.IsNullOrEmpty(a(0))) AndAlso String.IsNullOrEmpty(sInfo))
                            If _oIFD.TagExists(_TagNr) Then _oIFD.TagDelete(_TagNr)
                            Return True
                        Case (_Index < a.Length)
                            a(_Index) = sInfo
                            If String.IsNullOrEmpty(a(0)) Then a(0) = "!"
                    End Select
                    ' In UTF8 mode the type is ASCIIZ when every part is 7-bit ASCII, and UTF8
                    ' otherwise. In the other mode it is always ASCIIZ, and parts that the default
                    ' code page cannot represent are stored converted to UTF-8.
                    If AppFunctions.ExifWriteSupport = AppFunctions.ExifCharSet.UTF8 Then
                        Dim bCanAsAnsi As Boolean = True
                        For i As Integer = 0 To a.GetUpperBound(0)
                            If a(i) IsNot Nothing AndAlso Not TextExtension.IsCharSetASCII7(a(i)) Then
                                bCanAsAnsi = False
                                Exit For
                            End If
                        Next
                        If bCanAsAnsi Then
                            _oTag.ValueType = TIFF_IFDType.ASCIIZ
                        Else
                            _oTag.ValueType = TIFF_IFDType.UTF8
                        End If
                        ' Parts are joined with NUL and trailing NULs trimmed, so an empty last
                        ' part leaves no separator. For example, {"Alice", Nothing} becomes
                        ' "Alice".
                        _oTag.Value = String.Join(ChrW(0), a).TrimEnd(ChrW(0))
                    Else
                        _oTag.ValueType = TIFF_IFDType.ASCIIZ
                        For i As Integer = 0 To a.Length - 1
                            If Not TextExtension.CanConvertFromDefault(a(i)) Then
                                a(i) = TextExtension.ConvertAnsi2UTF8(a(i))
                            End If
                        Next
                        _oTag.Value = String.Join(ChrW(0), a).TrimEnd(ChrW(0))
                    End If
                    RaiseEvent Dirty()
                    Return True
                Case ExifTag.DateTime, ExifTag.DateTimeDigitized, ExifTag.DateTimeOriginal
                    ' The input is the date text, optionally followed by the separator and an
                    ' offset, as ReadInfo builds it. The offset tag is written only when the
                    ' offset is 6 characters without "!", such as "+02:00"; otherwise the offset
                    ' tag is removed.
                    Dim a() As String = sInfo.Split("|"c)
                    _oTag.Value = a(0)
                    If a.Length > 1 AndAlso a(1).Length = (4 + 1 + 1) AndAlso Not a(1).Contains("!") Then
                        Select Case _oTag.Tag
                            Case ExifTag.DateTime
                                Try
                                    Dim i As IFD = _oIFD.Root.GetIFDByDef(IFDPos.ExifIFD)
                                    ' The DateTime offset goes into the Exif directory. Failures,
                                    ' for example when that directory is missing, are ignored.
                                    i.TagAdd(ExifTag.OffsetTime, a(1), CType(0, TIFF_IFDType))
                                Catch
                                End Try
                            Case ExifTag.DateTimeOriginal
                                _oIFD.TagAdd(ExifTag.OffsetTimeOriginal, a(1), CType(0, TIFF_IFDType))
                            Case ExifTag.DateTimeDigitized
                                _oIFD.TagAdd(ExifTag.OffsetTimeDigitized, a(1), CType(0, TIFF_IFDType))
                        End Select
                    Else
                        Select Case _oTag.Tag
                            Case ExifTag.DateTime
                                Try
                                    Dim i As IFD = _oIFD.Root.GetIFDByDef(IFDPos.ExifIFD)
                                    i.TagDelete(ExifTag.OffsetTime)
                                Catch
                                End Try
                            Case ExifTag.DateTimeOriginal
                                _oIFD.TagDelete(ExifTag.OffsetTimeOriginal)
                            Case ExifTag.DateTimeDigitized
                                _oIFD.TagDelete(ExifTag.OffsetTimeDigitized)
                        End Select
                    End If
                    RaiseEvent Dirty()
                    Return True
                Case Else
                    ' Only text-typed tags get a new type. A tag of any other type receives the
                    ' string as it is.
                    If _oTag.ValueType = TIFF_IFDType.ASCIIZ OrElse _oTag.ValueType = TIFF_IFDType.UTF8 Then
                        If AppFunctions.ExifWriteSupport = AppFunctions.ExifCharSet.UTF8 Then
                            If TextExtension.IsCharSetASCII7(sInfo) Then
                                _oTag.ValueType = TIFF_IFDType.ASCIIZ
                            Else
                                _oTag.ValueType = TIFF_IFDType.UTF8
                            End If
                        Else
                            If _oTag.ValueType = TIFF_IFDType.UTF8 OrElse _oTag.ValueType = TIFF_IFDType.ASCIIZ Then
                                _oTag.ValueType = TIFF_IFDType.ASCIIZ
                                If Not TextExtension.CanConvertFromDefault(sInfo) Then
                                    sInfo = TextExtension.ConvertAnsi2UTF8(sInfo)
                                End If
                            End If
                        End If
                    End If
                    _oTag.Value = sInfo
                    RaiseEvent Dirty()
                    Return True
            End Select
            ' Reached only for a UserComment whose _Type is none of the four enum members.
            Return False
        End Function
        ''' <summary>
        ''' Comparer for the keyword sort; CaseInsensitiveComparer compares by the current culture.
        ''' </summary>
        Private Function Compare(ByVal a As Object, ByVal b As Object) As Integer
            Dim cic As New CaseInsensitiveComparer()  '' Needed to sort A-Z and a-z
            Return cic.Compare(a, b)
        End Function
    End Class
End Class
End Namespace
