Imports System.IO
Imports System.Threading
Imports RenraRia.Threading
Imports RenraRia.File
Imports RenraRia.Picture


Partial Public Class CopyCard
    Inherits Form
    Implements RenraRia.Localization.ILocalizationResource


    Partial Public Class ScanDrive
        Inherits ThreadWrapperBase
        Implements IDisposable


        ''' <summary>
        ''' Runs on the scanner thread. It lists the subfolders of the DCIM path on the drive and
        ''' keeps those whose names begin with three digits. Their files are grouped into
        ''' FileInfoCard entries keyed by the last four characters of the name. Depending on
        ''' _SortType it also fills SortDate and sorts _Files after each folder. If listing the
        ''' folders throws an IOException and the user does not retry, the task ends with no folders
        ''' and no files.
        ''' </summary>
        Protected Overrides Sub DoTask()
            ' Substring(0, 2) keeps the drive part, so "E:\" is shown as "E:"; the drive string
            ' must have at least two characters.
            RaiseEvent Action(String.Format(_Resources(52), _Drive.Substring(0, 2)))
            Dim dirPath As String = Path.Combine(_Drive, _DCIMPath)
            Dim dirs() As String = Nothing
            Do
                Try
                    dirs = Directory.GetDirectories(dirPath)   'May thows exception.
                Catch ex As IO.IOException
                    Try
                        ' The wait cursor belongs to the form's thread, so it is switched through
                        ' Invoke. The message box itself is shown from this thread without an
                        ' owner.
                        _Form.Invoke(New SetWaitCursorCallback(AddressOf SetWaitCursor), New Object() {False})
                        If RenraRia.MessageBox.Message.Show(_Resources(53) & dirPath & _Str(99) & ex.Message, _Resources(2), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.RetryCancel, RenraRia.MessageBox.eButton.None, _Str(100)) <> RenraRia.MessageBox.eButton.Retry Then
                            Exit Sub
                        Else
                            ' Continue Do still runs the Finally, which restores the wait cursor,
                            ' before GetDirectories is tried again.
                            Continue Do
                        End If
                    Finally
                        _Form.Invoke(New SetWaitCursorCallback(AddressOf SetWaitCursor), New Object() {True})
                    End Try
                End Try
                Exit Do
            Loop
            ' The first pass fills _Dirs before any file is read, so Folders lists every
            ' qualifying folder while files are still being grouped. A name such as "100ABCDE"
            ' qualifies because "100" is numeric; "MISC" does not.
            For Each Dir As String In dirs
                If IsNumeric(Strings.Left(Path.GetFileName(Dir), 3)) Then
                    _Dirs.Add(Dir)
                End If
            Next
            For Each Dir As String In dirs
                Dim isDCIM As Boolean = IsNumeric(Strings.Left(Path.GetFileName(Dir), 3))
                If isDCIM Then
                    RaiseEvent Action(String.Format(_Resources(54), Dir))
                    ' The folder's string hash is stored on each new card. CopyScannedFiles and
                    ' StartDownload hash the Folders entries the same way to find a card's folder.
                    Dim pathHash As Integer = Dir.GetHashCode
                    Dim di As New RenraRia.File.DirectoryInfo(Dir, Nothing, RenraRia.File.AccessType.Local) 'Initial new class Just to get the file names.
                    Dim fi() As RenraRia.File.FileInfo = di.GetFiles()
                    If _SortType = LinkSortingInfo.UnSorted Then
                        For Each f As RenraRia.File.FileInfo In fi
                            ' With archive-only scanning, files whose archive bit is clear are
                            ' skipped; CopyScannedFiles clears that bit on the files it copies.
                            If _ScanArchiveOnly AndAlso (f.Attributes And FileAttributes.Archive) = 0 Then Continue For
                            ' "IMG_0042.JPG" gives "0042", so every file of this scan ending in
                            ' 0042 joins the same card, whatever its extension or folder.
                            Dim newSortName As String = Strings.Right(Path.GetFileNameWithoutExtension(f.DisplayName), 4)
                            Dim imgCard As FileInfoCard
                            ' Only a new card records the folder hash and, in the date modes, a
                            ' first SortDate. Later files with the same ending are only appended
                            ' to FileNames.
                            If _FilesIndex.ContainsKey(newSortName) Then
                                imgCard = _FilesIndex(newSortName)
                                imgCard.FileNames.Add(New FilePositions With {.Source = f})
                            Else
                                imgCard = New FileInfoCard With {.PathHashCode = pathHash, .SortName = newSortName}
                                imgCard.FileNames.Add(New FilePositions With {.Source = f})
                                _Files.Add(imgCard)
                                _FilesIndex.Add(newSortName, imgCard)
                            End If
                        Next
                    ElseIf _SortType = LinkSortingInfo.FileName Then
                        For Each f As RenraRia.File.FileInfo In fi
                            If _ScanArchiveOnly AndAlso (f.Attributes And FileAttributes.Archive) = 0 Then Continue For
                            Dim newSortName As String = Strings.Right(Path.GetFileNameWithoutExtension(f.DisplayName), 4)
                            Dim imgCard As FileInfoCard
                            If _FilesIndex.ContainsKey(newSortName) Then
                                imgCard = _FilesIndex(newSortName)
                                imgCard.FileNames.Add(New FilePositions With {.Source = f})
                            Else
                                imgCard = New FileInfoCard With {.PathHashCode = pathHash, .SortName = newSortName}
                                imgCard.FileNames.Add(New FilePositions With {.Source = f})
                                _Files.Add(imgCard)
                                _FilesIndex.Add(newSortName, imgCard)
                            End If
                        Next
                        RaiseEvent Action(String.Format(_Resources(55), Dir))
                        ' The whole _Files list gathered so far is sorted again after each folder,
                        ' so the final order covers all folders.
                        _Files.Sort(AddressOf ScanDrive.SortCompareText)
                        ' Nothing is passed as the status text once sorting is done.
                        RaiseEvent Action(Nothing)
                    ElseIf _SortType = LinkSortingInfo.FileDateTime Then
                        For Each f As RenraRia.File.FileInfo In fi
                            If _ScanArchiveOnly AndAlso (f.Attributes And FileAttributes.Archive) = 0 Then Continue For
                            Dim newSortName As String = Strings.Right(Path.GetFileNameWithoutExtension(f.DisplayName), 4)
                            Dim imgCard As FileInfoCard
                            If _FilesIndex.ContainsKey(newSortName) Then
                                imgCard = _FilesIndex(newSortName)
                                imgCard.FileNames.Add(New FilePositions With {.Source = f})
                                ' When a file joins an existing card, only a recognised picture
                                ' type may replace SortDate, and its extension then decides. One
                                ' extension always overwrites the date. Three extensions overwrite
                                ' it only when no earlier file in the card is a picture type. Any
                                ' other picture type always overwrites it.
                                If Picture.TestFileType(f.DisplayName) Then
                                    Select Case f.Extension.ToLower
                                        Case _Str(104)
                                            imgCard.SortDate = f.LastWriteTime
                                        Case _Str(103), _Str(102), _Str(101)
                                            'If this is the only jpg then show the date of the jpg.
                                            'Hides the 32 bit float dng.
                                            Dim other As Boolean = True
                                            ' The loop stops at Count - 2 so that the file just
                                            ' appended is left out and only the files already in
                                            ' the card are checked.
                                            For inc As Integer = 0 To imgCard.FileNames.Count - 2
                                                If Picture.TestFileType(imgCard.FileNames(inc).Source.DisplayName) Then
                                                    other = False
                                                    Exit For
                                                End If
                                            Next
                                            If other Then imgCard.SortDate = f.LastWriteTime
                                        Case Else
                                            imgCard.SortDate = f.LastWriteTime
                                    End Select
                                End If
                            Else
                                ' A new card starts with the date of its first file, whatever that
                                ' file's type.
                                imgCard = New FileInfoCard With {.PathHashCode = pathHash, .SortName = newSortName, .SortDate = f.LastWriteTime}
                                imgCard.FileNames.Add(New FilePositions With {.Source = f})
                                _Files.Add(imgCard)
                                _FilesIndex.Add(newSortName, imgCard)
                            End If
                        Next
                        RaiseEvent Action(String.Format(_Resources(56), _Drive.Substring(0, 2)))
                        _Files.Sort(AddressOf ScanDrive.SortCompareDate)
                        RaiseEvent Action(Nothing)
                    ElseIf _SortType = LinkSortingInfo.ExifDateTimeOriginal Then
                        For Each f As RenraRia.File.FileInfo In fi
                            If _ScanArchiveOnly AndAlso (f.Attributes And FileAttributes.Archive) = 0 Then Continue For
                            Dim newSortName As String = Strings.Right(Path.GetFileNameWithoutExtension(f.DisplayName), 4)
                            Dim imgCard As FileInfoCard
                            If _FilesIndex.ContainsKey(newSortName) Then
                                imgCard = _FilesIndex(newSortName)
                                imgCard.FileNames.Add(New FilePositions With {.Source = f})
                                If Picture.TestFileType(f.DisplayName) Then
                                    Select Case f.Extension.ToLower
                                        Case _Str(104)
                                            imgCard.SortDate = f.LastWriteTime
                                        Case _Str(103)
                                            'If this is the only jpg then get the date from the jpg.
                                            'Hides the 32 bit float dng.
                                            Dim other As Boolean = True
                                            For inc As Integer = 0 To imgCard.FileNames.Count - 2
                                                If Picture.TestFileType(imgCard.FileNames(inc).Source.DisplayName) Then
                                                    other = False
                                                    Exit For
                                                End If
                                            Next
                                            If other Then imgCard.SortDate = _GetExifDateTime(f)
                                        ' Once the card exists, files with this extension never
                                        ' change its date.
                                        Case _Str(102)
                                            'ignore the small files here.
                                        Case Else
                                            imgCard.SortDate = f.LastWriteTime
                                    End Select
                                End If
                            Else
                                ' A new card takes the EXIF date of its first file.
                                ' _GetExifDateTime falls back to the file times when a file has no
                                ' usable EXIF data.
                                imgCard = New FileInfoCard With {.PathHashCode = pathHash, .SortName = newSortName, .SortDate = _GetExifDateTime(f)}
                                imgCard.FileNames.Add(New FilePositions With {.Source = f})
                                _Files.Add(imgCard)
                                _FilesIndex.Add(newSortName, imgCard)
                            End If
                        Next
                        RaiseEvent Action(String.Format(_Resources(56), _Drive.Substring(0, 2)))
                        _Files.Sort(AddressOf ScanDrive.SortCompareDate)
                        RaiseEvent Action(Nothing)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Returns the capture time of a picture. It tries DateTimeOriginal, then
        ''' DateTimeDigitized, then the DateTime tag of the first page, then the file's last write
        ''' time. The creation time is used when the last write time equals DateTime.MinValue. Only
        ''' the first tag that exists is tried: if its conversion throws an ApplicationException,
        ''' the method goes straight to the file times and does not try the next tag.
        ''' </summary>
        Protected Overridable Function _GetExifDateTime(ByVal f As RenraRia.File.FileInfo) As DateTime
            If Picture.TestFileType(f.DisplayName) Then
                Using pic As New Picture(f, True, False)
                    If pic.HasExif(False) Then
                        Dim tiff As UNI_Tiff = pic.UNIExifObject()
                        Dim ifd As UNI_IFD = tiff.ExifIFD()
                        If ifd.TagExists(ExifTag.DateTimeOriginal) = True Then
                            Try
                                Dim subSec As String = TryCast(ifd.TagValue(ExifTag.SubSecTimeOriginal), String)
                                If Not String.IsNullOrEmpty(subSec) Then
                                    Try
                                        ' The sub-second text is added as milliseconds through
                                        ' CDbl, so "123" adds 123 ms. If that conversion or the
                                        ' addition fails, the date without it is returned.
                                        Return Picture.ConvertExifDateTimeToDate(TryCast(ifd.TagValue(ExifTag.DateTimeOriginal), String)).AddMilliseconds(CDbl(subSec))
                                    Catch
                                    End Try
                                End If
                                Return Picture.ConvertExifDateTimeToDate(TryCast(ifd.TagValue(ExifTag.DateTimeOriginal), String))
                            Catch ex As ApplicationException
                            End Try
                        ElseIf ifd.TagExists(ExifTag.DateTimeDigitized) = True Then
                            Try
                                Dim subSec As String = TryCast(ifd.TagValue(ExifTag.SubSecTimeDigitized), String)
                                If Not String.IsNullOrEmpty(subSec) Then
                                    Try
                                        Return Picture.ConvertExifDateTimeToDate(TryCast(ifd.TagValue(ExifTag.DateTimeDigitized), String)).AddMilliseconds(CDbl(subSec))
                                    Catch
                                    End Try
                                End If
                                Return Picture.ConvertExifDateTimeToDate(TryCast(ifd.TagValue(ExifTag.DateTimeDigitized), String))
                            Catch ex As ApplicationException
                            End Try
                        ElseIf tiff.Page(0).TagExists(ExifTag.DateTime) = True Then
                            Try
                                Return Picture.ConvertExifDateTimeToDate(TryCast(tiff.Page(0).TagValue(ExifTag.DateTime), String))
                            Catch ex As ApplicationException
                            End Try
                        End If
                    End If
                End Using
            End If
            Dim fileDate As DateTime = f.LastWriteTime
            ' A last write time equal to DateTime.MinValue counts as missing, and the creation
            ' time is used instead.
            If DateTime.Compare(fileDate, DateTime.MinValue) = 0 Then
                fileDate = f.CreationTime
            End If
            Return fileDate
        End Function

        ''' <summary>
        ''' Orders cards by SortName with a case-sensitive culture comparison. Both arguments must
        ''' be FileInfoCard objects; otherwise TryCast gives Nothing and reading the property
        ''' throws.
        ''' </summary>
        Public Shared Function SortCompareText(ByVal x As Object, ByVal y As Object) As Integer
            Return String.Compare(TryCast(x, FileInfoCard).SortName, TryCast(y, FileInfoCard).SortName, False)
        End Function

        ''' <summary>
        ''' Orders cards by SortDate and breaks ties by SortName, so cards with equal dates still
        ''' come out in name order.
        ''' </summary>
        Public Shared Function SortCompareDate(ByVal x As Object, ByVal y As Object) As Integer
            Dim result As Integer = DateTime.Compare(TryCast(x, FileInfoCard).SortDate, TryCast(y, FileInfoCard).SortDate)
            If result = 0 Then
                Return SortCompareText(x, y)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Disposing only clears the collections and the path fields. disposedValue is set even
        ''' when the method is called with disposing False.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not disposedValue Then
                If disposing Then
                    _Files.Clear()
                    _FilesIndex.Clear()
                    _Dirs.Clear()
                    _DCIMPath = Nothing
                    _Drive = Nothing
                End If
            End If
            disposedValue = True
        End Sub

        ''' <summary>
        ''' StartDownload disposes every scanner after copying, which empties their card lists.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Protected Delegate Sub SetWaitCursorCallback(ByVal wait As Boolean)

        ''' <summary>
        ''' The signature of Action; message can be Nothing.
        ''' </summary>
        Public Delegate Sub ActionEventHandler(ByVal message As String)
    End Class

    Partial Public Class ScanFolder
        Inherits ScanDrive

        ''' <summary>
        ''' The single folder that this scanner reports through Folders.
        ''' </summary>
        Protected _ScanFolderPath As String
        Private disposedValue As Boolean

        ''' <summary>
        ''' Uses the protected base constructor, so _Drive and _DCIMPath stay Nothing. StartDownload
        ''' uses a TryCast to ScanFolder to keep such scanners out of drive ejection.
        ''' </summary>
        Public Sub New(ByVal Form As Form, ByVal FolderPath As String, ByVal SortType As LinkSortingInfo, ByVal _ScanArchiveOnly As Boolean, Optional ByVal Priority As ThreadPriority = ThreadPriority.Normal)
            MyBase.New(Form, SortType, _ScanArchiveOnly, Priority)
            _ScanFolderPath = FolderPath
        End Sub

        ''' <summary>
        ''' Returns a one-element array holding _ScanFolderPath, so a card whose hash matches gets
        ''' folder index 0 in the copy loops.
        ''' </summary>
        Public Overrides ReadOnly Property Folders() As String()
            Get
                Dim result(0) As String
                result(0) = _ScanFolderPath
                Return result
            End Get
        End Property
    End Class

End Class
