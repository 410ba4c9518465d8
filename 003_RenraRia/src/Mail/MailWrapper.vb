Imports System.IO

Namespace RenraRia.Mail

    ''' <summary>
    ''' Sendet eine Mail über das Mail-Werkzeug MAPIWrapper.exe (neben dem Programm): die Empfänger,
    ''' Anhänge, Betreff und Text werden in eine Mail-Datei geschrieben (Sektionen To, CC, BCC, Attachment
    ''' und Mail mit Subject und Body), das Werkzeug wird mit dieser Datei gestartet und öffnet das
    ''' Mailprogramm. Die Bitbreite des Mailprogramms (AppFunctions.MailClientBitWidth) wird mitgeführt.
    ''' </summary>
    Public Class MailWrapper
        Implements IDisposable

        ''' <summary>
        ''' Rückgabe des Werkzeugs (0, die MAPI-Ergebnisse, 100 bis 102) und Fehler beim Start
        ''' </summary>
        Public Enum ErrorNr As Integer
            Ok = 0
            UserAbort = 1
            Failure = 2
            LogInFailure = 3
            DiskFull = 4
            InsufficientMemory = 5
            TooManySessions = 8
            TooManyFiles = 9
            TooManyRecipients = 10
            AttachmentNotFound = 11
            AttachmentOpenFailure = 12
            AttachmentWriteFailure = 13
            UnknownRecipient = 14
            BadReciptype = 15
            NoMessages = 16
            InvalidMessage = 17
            TextTooLarge = 18
            InvalidSession = 19
            TypeNotSupported = 20
            AmbiguousRecipient = 21
            MessageInUse = 22
            NetworkFailure = 23
            InvalidEditfields = 24
            InvalidRecips = 25
            NotSupported = 26
            EmptyArguments = 100
            FileDoesNotExist = 101
            INIUnCoded = 102
            ''' <summary>
            ''' Values from 200 up are set only inside SendPopup, when the tool is missing, fails to
            ''' start or runs past the wait; lower values arrive as the tool's exit code.
            ''' </summary>
            ToolNotFound = 200
            ToolNotStarted = 201
            TimeOut = 202
        End Enum

        Public Const ToolFileName As String = "MAPIWrapper.exe"

        Private ReadOnly _BitWidth As Integer
        Private ReadOnly _WaitForExit As Boolean
        Private ReadOnly _TimeOut As Integer
        ''' <summary>
        ''' Each recipient list holds (Name, Address) pairs in the order they were added, and
        ''' WriteMailFile writes them as key Name with value Address.
        ''' </summary>
        Private ReadOnly _To As New List(Of KeyValuePair(Of String, String))
        Private ReadOnly _CC As New List(Of KeyValuePair(Of String, String))
        Private ReadOnly _BCC As New List(Of KeyValuePair(Of String, String))
        Private ReadOnly _Attachments As New List(Of String)
        ''' <summary>
        ''' Starts at Ok, so Result reads 0 before any send has been attempted.
        ''' </summary>
        Private _Result As Integer = ErrorNr.Ok
        ''' <summary>
        ''' Stays Nothing until SendPopup runs, and keeps the path of the last written file even
        ''' after that file has been deleted.
        ''' </summary>
        Private _MailFile As String

        ''' <param name="BitWidth">Bitbreite des Mailprogramms (32 oder 64)</param>
        ''' <param name="WaitForExit">Auf das Ende des Werkzeugs warten und sein Ergebnis auswerten</param>
        ''' <param name="TimeOut">Wartezeit in Millisekunden, -1 ohne Grenze</param>
        Public Sub New(ByVal BitWidth As Integer, ByVal WaitForExit As Boolean, ByVal TimeOut As Integer)
            ' The values are only stored; BitWidth is not used by any sending step in this class.
            _BitWidth = BitWidth
            _WaitForExit = WaitForExit
            _TimeOut = TimeOut
        End Sub

        Public ReadOnly Property BitWidth As Integer
            Get
                Return _BitWidth
            End Get
        End Property

        Public Sub AddTo(ByVal Name As String, ByVal Address As String)
            _To.Add(New KeyValuePair(Of String, String)(Name, Address))
        End Sub

        Public Sub AddCC(ByVal Name As String, ByVal Address As String)
            _CC.Add(New KeyValuePair(Of String, String)(Name, Address))
        End Sub

        Public Sub AddBCC(ByVal Name As String, ByVal Address As String)
            _BCC.Add(New KeyValuePair(Of String, String)(Name, Address))
        End Sub

        Public Sub AddAttachment(ByVal FileName As String)
            _Attachments.Add(FileName)
        End Sub

        ''' <summary>
        ''' Ergebnis des letzten Versands (ErrorNr)
        ''' </summary>
        Public ReadOnly Property Result As Integer
            Get
                Return _Result
            End Get
        End Property

        Public ReadOnly Property ExitMessage As String
            Get
                ' Joins the enum name with the raw number, e.g. 202 gives "TimeOut (202)"; an exit
                ' code with no enum member, such as 7, gives "7 (7)".
                Return CType(_Result, ErrorNr).ToString() & " (" & _Result.ToString() & ")"
            End Get
        End Property

        ''' <summary>
        ''' Die zuletzt geschriebene Mail-Datei
        ''' </summary>
        Public ReadOnly Property MailFile As String
            Get
                Return _MailFile
            End Get
        End Property

        ''' <summary>
        ''' Schreibt die Mail-Datei, wie das Mail-Werkzeug sie liest
        ''' </summary>
        Public Sub WriteMailFile(ByVal FileName As String, ByVal Subject As String, ByVal Body As String)
            Dim oINI As New INI.FileBase()
            AddSection(oINI, "To", _To)
            AddSection(oINI, "CC", _CC)
            AddSection(oINI, "BCC", _BCC)
            ' The Attachment section is written only when there are attachments, with keys "0",
            ' "1", ... in the order they were added.
            If _Attachments.Count > 0 Then
                oINI.SectionAdd("Attachment", True)
                With oINI.Item("Attachment", True)
                    For i As Integer = 0 To _Attachments.Count - 1
                        .KeyAdd(i.ToString(), _Attachments(i))
                    Next
                End With
            End If
            ' The Mail section is always written, and a Nothing subject or body becomes an empty
            ' value.
            oINI.SectionAdd("Mail", True)
            With oINI.Item("Mail", True)
                .KeyAdd("Subject", If(Subject, ""))
                ' Line breaks are replaced so the body stays on one INI line, e.g. "a" & vbCrLf &
                ' "b" becomes "a" & Chr(255) & Chr(254) & "b".
                .KeyAdd("Body", If(Body, "").Replace(vbCr, Chr(255)).Replace(vbLf, Chr(254)))
            End With
            oINI.SaveAs(FileName)
        End Sub

        Private Shared Sub AddSection(ByVal oINI As INI.FileBase, ByVal Name As String, ByVal Items As List(Of KeyValuePair(Of String, String)))
            ' An empty list writes no section at all rather than an empty one.
            If Items.Count = 0 Then Return
            oINI.SectionAdd(Name, True)
            With oINI.Item(Name, True)
                For Each Item As KeyValuePair(Of String, String) In Items
                    .KeyAdd(Item.Key, Item.Value)
                Next
            End With
        End Sub

        ''' <summary>
        ''' Schreibt die Mail-Datei und startet das Mail-Werkzeug damit; True, wenn es das Mailprogramm geöffnet hat
        ''' (ohne Warten: wenn es gestartet ist)
        ''' </summary>
        Public Function SendPopup(ByVal Subject As String, ByVal Body As String) As Boolean
            ' The tool is looked for only in the application's base directory, not on the search
            ' path.
            Dim Tool As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ToolFileName)
            If Not System.IO.File.Exists(Tool) Then
                _Result = ErrorNr.ToolNotFound
                Return False
            End If

            ' A timestamp down to milliseconds keeps each mail file's name distinct between calls
            ' made at different times.
            _MailFile = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "Mail" & Now.ToString("yyyyMMddHHmmssfff") & ".ini")
            WriteMailFile(_MailFile, Subject, Body)

            Dim Start As New ProcessStartInfo With {.UseShellExecute = False, .CreateNoWindow = True}
            ' The type Mono.Runtime exists only under Mono, where the executable is handed to the
            ' mono runtime as its first argument.
            If Type.GetType("Mono.Runtime") IsNot Nothing Then
                ' Unter Mono wird das Werkzeug über die Laufzeit gestartet
                Start.FileName = "mono"
                ' Both paths are quoted so that spaces in the tool or temp path do not split the
                ' arguments.
                Start.Arguments = """" & Tool & """ """ & _MailFile & """"
            Else
                Start.FileName = Tool
                Start.Arguments = """" & _MailFile & """"
            End If

            Dim Tooling As Process
            Try
                ' A start failure can either throw or return Nothing, and both cases are reported
                ' as ToolNotStarted.
                Tooling = Process.Start(Start)
            Catch ex As Exception
                _Result = ErrorNr.ToolNotStarted
                Return False
            End Try
            If Tooling Is Nothing Then
                _Result = ErrorNr.ToolNotStarted
                Return False
            End If

            Using Tooling
                ' Without waiting, success means only that the process started, and the mail file
                ' is left in place because the tool still has to read it.
                If Not _WaitForExit Then
                    _Result = ErrorNr.Ok
                    Return True
                End If
                ' A negative timeout is turned into Timeout.Infinite; on a timeout the method
                ' returns early, so the mail file is not deleted.
                If Not Tooling.WaitForExit(If(_TimeOut < 0, System.Threading.Timeout.Infinite, _TimeOut)) Then
                    _Result = ErrorNr.TimeOut
                    Return False
                End If
                ' The exit code is stored unchanged, so a code outside ErrorNr still ends up in
                ' Result.
                _Result = Tooling.ExitCode
            End Using
            ' The file is deleted only after the tool has exited, whatever its result.
            DeleteMailFile()
            Return _Result = ErrorNr.Ok
        End Function

        Private Sub DeleteMailFile()
            ' Errors while deleting are ignored, so a file that is locked or already gone does not
            ' change the result.
            If String.IsNullOrEmpty(_MailFile) Then Return
            Try
                System.IO.File.Delete(_MailFile)
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Only the recipient and attachment lists are cleared; the mail file and Result are left
        ''' as they are, and a later send writes no recipient sections.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            _To.Clear()
            _CC.Clear()
            _BCC.Clear()
            _Attachments.Clear()
        End Sub

    End Class

    ''' <summary>
    ''' Fehler beim Zusammenstellen einer Mail
    ''' </summary>
    Public Class MailException
        Inherits Exception

        ''' <summary>
        ''' Carries only a message, with no inner exception.
        ''' </summary>
        Public Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub

    End Class

End Namespace
