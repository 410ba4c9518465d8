' Stand-in: ShellLink, the Windows shell's shortcut object (IShellLink/IPersistFile), which no file of the
' first commit holds and which has no COM here. It reads and writes shortcut files (.lnk) itself, in the
' Shell Link Binary File Format: the target (LinkInfo's local base path, a network path or the relative
' path), the description, the working directory and the icon location. Only the members that the
' program's files call.

Imports System.IO
Imports System.Text

Public Class ShellLink
    Implements IDisposable

    Private Const HasLinkTargetIDList As Integer = &H1
    Private Const HasLinkInfo As Integer = &H2
    Private Const HasName As Integer = &H4
    Private Const HasRelativePath As Integer = &H8
    Private Const HasWorkingDir As Integer = &H10
    Private Const HasArguments As Integer = &H20
    Private Const HasIconLocation As Integer = &H40
    Private Const IsUnicode As Integer = &H80
    Private Shared ReadOnly LinkCLSID As New Guid("00021401-0000-0000-C000-000000000046")

    Private _Target As String = String.Empty
    Private _Description As String = String.Empty
    Private _WorkingDirectory As String = String.Empty
    Private _Arguments As String = String.Empty
    Private _IconPath As String = String.Empty
    Private _IconIndex As Integer

    Public Sub New()
    End Sub

    ''' <summary>Öffnet die Verknüpfung <paramref name="linkFile"/>.</summary>
    Public Sub New(ByVal linkFile As String)
        Open(linkFile)
    End Sub

    ''' <summary>Ziel der Verknüpfung.</summary>
    Public Property Target As String
        Get
            Return _Target
        End Get
        Set(ByVal value As String)
            _Target = If(value, String.Empty)
        End Set
    End Property

    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = If(value, String.Empty)
        End Set
    End Property

    Public Property WorkingDirectory As String
        Get
            Return _WorkingDirectory
        End Get
        Set(ByVal value As String)
            _WorkingDirectory = If(value, String.Empty)
        End Set
    End Property

    Public Property IconPath As String
        Get
            Return _IconPath
        End Get
        Set(ByVal value As String)
            _IconPath = If(value, String.Empty)
        End Set
    End Property

    Public Property IconIndex As Integer
        Get
            Return _IconIndex
        End Get
        Set(ByVal value As Integer)
            _IconIndex = value
        End Set
    End Property

    Private Sub Open(ByVal linkFile As String)
        Dim data As Byte() = File.ReadAllBytes(linkFile)
        If data.Length < &H4C OrElse BitConverter.ToInt32(data, 0) <> &H4C Then
            Throw New IOException("Not a shortcut file: " & linkFile)
        End If
        Dim flags As Integer = BitConverter.ToInt32(data, &H14)
        _IconIndex = BitConverter.ToInt32(data, &H38)
        Dim pos As Integer = &H4C
        ' A link that holds only a target ID list gets an empty Target here, or one built from its
        ' relative path. The Windows shell resolves such a target from the ID list itself.
        If (flags And HasLinkTargetIDList) <> 0 Then
            pos += 2 + BitConverter.ToUInt16(data, pos)
        End If
        If (flags And HasLinkInfo) <> 0 Then
            _Target = ReadLinkInfo(data, pos)
            pos += BitConverter.ToInt32(data, pos)
        End If
        Dim unicode As Boolean = (flags And IsUnicode) <> 0
        If (flags And HasName) <> 0 Then _Description = ReadStringData(data, pos, unicode)
        If (flags And HasRelativePath) <> 0 Then
            Dim relative As String = ReadStringData(data, pos, unicode)
            If _Target.Length = 0 Then
                _Target = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(Path.GetFullPath(linkFile)), relative))
            End If
        End If
        If (flags And HasWorkingDir) <> 0 Then _WorkingDirectory = ReadStringData(data, pos, unicode)
        If (flags And HasArguments) <> 0 Then _Arguments = ReadStringData(data, pos, unicode)
        If (flags And HasIconLocation) <> 0 Then _IconPath = ReadStringData(data, pos, unicode)
    End Sub

    Private Shared Function ReadLinkInfo(ByVal data As Byte(), ByVal start As Integer) As String
        Dim headerSize As Integer = BitConverter.ToInt32(data, start + 4)
        Dim infoFlags As Integer = BitConverter.ToInt32(data, start + 8)
        Dim suffix As String = ReadZString(data, start + BitConverter.ToInt32(data, start + 24), False)
        If headerSize >= &H24 Then
            Dim suffixUnicode As Integer = BitConverter.ToInt32(data, start + 32)
            If suffixUnicode > 0 Then suffix = ReadZString(data, start + suffixUnicode, True)
        End If
        If (infoFlags And 1) <> 0 Then
            Dim basePath As String = ReadZString(data, start + BitConverter.ToInt32(data, start + 16), False)
            If headerSize >= &H24 Then
                Dim baseUnicode As Integer = BitConverter.ToInt32(data, start + 28)
                If baseUnicode > 0 Then basePath = ReadZString(data, start + baseUnicode, True)
            End If
            Return basePath & suffix
        ElseIf (infoFlags And 2) <> 0 Then
            Dim netLink As Integer = start + BitConverter.ToInt32(data, start + 20)
            Dim netName As String = ReadZString(data, netLink + BitConverter.ToInt32(data, netLink + 8), False)
            Return If(suffix.Length > 0, netName & "\" & suffix, netName)
        End If
        Return String.Empty
    End Function

    Private Shared Function ReadZString(ByVal data As Byte(), ByVal start As Integer, ByVal unicode As Boolean) As String
        Dim ending As Integer = start
        If unicode Then
            Do While ending + 1 < data.Length AndAlso (data(ending) <> 0 OrElse data(ending + 1) <> 0)
                ending += 2
            Loop
            Return Encoding.Unicode.GetString(data, start, ending - start)
        End If
        Do While ending < data.Length AndAlso data(ending) <> 0
            ending += 1
        Loop
        Return Encoding.Default.GetString(data, start, ending - start)
    End Function

    Private Shared Function ReadStringData(ByVal data As Byte(), ByRef pos As Integer, ByVal unicode As Boolean) As String
        Dim count As Integer = BitConverter.ToUInt16(data, pos)
        pos += 2
        Dim length As Integer = If(unicode, count * 2, count)
        Dim value As String = If(unicode, Encoding.Unicode.GetString(data, pos, length), Encoding.Default.GetString(data, pos, length))
        pos += length
        Return value
    End Function

    ''' <summary>Speichert die Verknüpfung in <paramref name="linkFile"/>.</summary>
    Public Sub Save(ByVal linkFile As String)
        ' Save never sets HasLinkTargetIDList. The file it writes holds LinkInfo with a local base
        ' path only, even for a network target, while the shell's own IShellLink also stores an ID
        ' list for the target.
        Dim flags As Integer = HasLinkInfo Or IsUnicode
        If _Description.Length > 0 Then flags = flags Or HasName
        If _WorkingDirectory.Length > 0 Then flags = flags Or HasWorkingDir
        If _Arguments.Length > 0 Then flags = flags Or HasArguments
        If _IconPath.Length > 0 Then flags = flags Or HasIconLocation

        Using stream As New MemoryStream(), writer As New BinaryWriter(stream)
            ' All three header times are the moment of saving. The shell records the target's own
            ' creation, access and write times there instead.
            Dim now As Long = DateTime.Now.ToFileTime()
            writer.Write(&H4C)
            writer.Write(LinkCLSID.ToByteArray())
            writer.Write(flags)
            writer.Write(If(Directory.Exists(_Target), &H10, &H20))
            writer.Write(now)
            writer.Write(now)
            writer.Write(now)
            writer.Write(If(File.Exists(_Target), CInt(Math.Min(New FileInfo(_Target).Length, Integer.MaxValue)), 0))
            writer.Write(_IconIndex)
            writer.Write(1)
            writer.Write(CShort(0))
            writer.Write(CShort(0))
            writer.Write(0)
            writer.Write(0)

            ' LinkInfo: VolumeID and local base path, ANSI and Unicode
            Dim volumeID As Byte() = {&H11, 0, 0, 0, 3, 0, 0, 0, 0, 0, 0, 0, &H10, 0, 0, 0, 0}
            Dim ansiPath As Byte() = Encoding.Default.GetBytes(_Target & ChrW(0))
            Dim unicodePath As Byte() = Encoding.Unicode.GetBytes(_Target & ChrW(0))
            Dim basePath As Integer = &H24 + volumeID.Length
            Dim suffix As Integer = basePath + ansiPath.Length
            Dim baseUnicode As Integer = suffix + 1
            Dim suffixUnicode As Integer = baseUnicode + unicodePath.Length
            writer.Write(suffixUnicode + 2)
            writer.Write(&H24)
            writer.Write(1)
            writer.Write(&H24)
            writer.Write(basePath)
            writer.Write(0)
            writer.Write(suffix)
            writer.Write(baseUnicode)
            writer.Write(suffixUnicode)
            writer.Write(volumeID)
            writer.Write(ansiPath)
            writer.Write(CByte(0))
            writer.Write(unicodePath)
            writer.Write(CShort(0))

            For Each value As String In {_Description, _WorkingDirectory, _Arguments, _IconPath}
                If value.Length = 0 Then Continue For
                writer.Write(CUShort(value.Length))
                writer.Write(Encoding.Unicode.GetBytes(value))
            Next
            writer.Write(0)
            writer.Flush()
            File.WriteAllBytes(linkFile, stream.ToArray())
        End Using
    End Sub

    ''' <summary>
    ''' Dispose does nothing, since this stub holds no COM object to release.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
